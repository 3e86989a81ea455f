using AgilityDataManagement;
using AgilityFramework;
using Xunit;

namespace Menu_Agility.Tests
{
    public class SettingsTests
    {
        [Fact]
        public void MenuSettings_SavedInPlace_AreReadBackWithTheInstancesAndTheBroker()
        {
            var holder = MenuConstants.DataManagement;
            Assert.Same(holder, new AgilityConnection(null, new string[0], true).AgilityDataManagement);

            // What the settings window's Save does: the stored object is changed and given back.
            var settings = holder.AgilityConfiguration.MenuSettings;
            settings.AddNewInstance("/menu/one");
            settings.MqttServer = "127.0.0.1";
            settings.UseMosquitto = true;
            settings.ProxyServer = "http://127.0.0.1:3128";
            holder.AgilityConfiguration.MenuSettings = settings;

            var read = new DataManagement(holder.ConfigurationPath).AgilityConfiguration.MenuSettings;
            Assert.Equal("127.0.0.1", read.MqttServer);
            Assert.True(read.UseMosquitto);
            Assert.Equal("http://127.0.0.1:3128", read.ProxyServer);
            Assert.True(read.InstancesDictionary.ContainsKey("/menu/one"));
        }
    }
}
