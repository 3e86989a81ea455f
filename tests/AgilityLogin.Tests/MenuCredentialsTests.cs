using System.Collections.Generic;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityLogin;
using AgilityTransversal.Cryptograpy;
using Xunit;

public class MenuCredentialsTests
{
    [Fact]
    public void GetConnectionFromMenuAgility_TakesTheUserAndPasswordTheMenuSendsOverThePipe()
    {
        // Stand-in menu: answers the connection request on its pipe with the encrypted "user<>password". The pipe
        // name gets a suffix of its own so that other test runs listening as the menu do not answer.
        PipeServerName.ServerMenuAgility += "." + System.Guid.NewGuid().ToString("N");
        var menu = new PipeServer(PipeServerName.ServerMenuAgility);
        menu.PipeAction += (Dictionary<string, string> args) =>
            menu.Response(args[ConstantsUtility.PipeKey] == ConstantsUtility.Connection
                ? ServiceEncryption.InternalEncryption.Encrypt("ana@example.org<>s3cret")
                : "null");
        menu.Listen();

        var auth = new AuthControlRoom();

        Assert.True(auth.GetConnectionFromMenuAgility());
        Assert.Equal("ana@example.org", auth.UserName);
        Assert.Equal("s3cret", auth.Password);
    }
}
