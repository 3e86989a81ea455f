using System.Collections;
using System.Linq;
using System.Reflection;
using System.Resources;
using Xunit;

namespace Menu_Agility.Tests
{
    public class StartupTests
    {
        // Each program's Application says StartupUri="MainWindow.xaml", which WPF resolves from the assembly root.
        [Theory]
        [InlineData("AgilityIntercommunication")]
        [InlineData("AgilityMenuUpdater")]
        [InlineData("AgilityScheduleLogin")]
        [InlineData("AgilityUpdater")]
        [InlineData("Menu_Agility")]
        public void BuiltProgram_HoldsTheWindowItsStartupUriNames(string program)
        {
            var assembly = Assembly.Load(program);
            using (var reader = new ResourceReader(assembly.GetManifestResourceStream(program + ".g.resources")))
                Assert.Contains("mainwindow.baml", reader.Cast<DictionaryEntry>().Select(e => (string)e.Key));
        }
    }
}
