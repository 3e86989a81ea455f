using System;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using AgilityDataManagement;
using AgilityFramework;
using AgilityFramework.Utility;
using AgilityLogin;
using AgilityTransversal.Cryptograpy;
using Newtonsoft.Json.Linq;
using Xunit;

public class AuthControlRoomTests
{
    private static AuthControlRoom SignInService(ControlRoomStandIn server)
    {
        ConstantsUtility.DataManagement = new DataManagement(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "AgilityConfiguration.CFG"));
        ConstantsUtility.DataManagement.AgilityConfiguration.UserSettings.Preferences.OAuth2 = false;
        return new AuthControlRoom { AgilityConnection = new AgilityConnection(null, new[] { server.Address }, false) };
    }

    // The public Login(...) cannot be run under Mono: it shows an AgilityUiTheme message box (WPF types) in
    // the same method. Its classic branch is this private Login(user, password, source), called as it calls it.
    private static LoginResult ClassicLogin(AuthControlRoom auth, string username, string password) =>
        (LoginResult)typeof(AuthControlRoom)
            .GetMethod("Login", BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(string), typeof(string), typeof(string) }, null)
            .Invoke(auth, new object[] { username, password, "agilitystudio" });

    [Fact]
    public void ClassicLogin_PostsTheCredentialsAsJson_AndKeepsTheUserOrTheRefusal()
    {
        using (var server = new ControlRoomStandIn((request, body) =>
               {
                   if (request.Url.AbsolutePath != "/auth/login")
                       return string.Empty;
                   var credentials = JObject.Parse(body);
                   return (string)credentials["password"] == "pa\"ss"
                       ? "{\"success\":true,\"Username\":\"" + credentials["username"] + "\",\"Token\":\"t1\",\"Perms\":\"O\"}"
                       : "{\"success\":false,\"error\":\"wrong password\"}";
               }))
        {
            var auth = SignInService(server);

            Assert.Equal(LoginResult.Success, ClassicLogin(auth, "ana", "pa\"ss"));
            Assert.True(AuthUtility.UserAuthenticated.success);
            Assert.Equal("ana", AuthUtility.UserAuthenticated.Username);
            Assert.Equal("t1", new DataManagement(ConstantsUtility.DataManagement.ConfigurationPath).AgilityConfiguration.UserSettings.Token);

            ClassicLogin(auth, "ana", "other");
            Assert.False(AuthUtility.UserAuthenticated.success);
            Assert.Equal("wrong password", AuthUtility.UserAuthenticated.error);
        }
    }

    [Fact]
    public void ClassicLogin_CannotConnectWhenTheServerDoesNotAnswer()
    {
        ControlRoomStandIn server;
        using (server = new ControlRoomStandIn((request, body) => string.Empty)) { }

        Assert.Equal(LoginResult.CannotConnect, ClassicLogin(SignInService(server), "ana", "pw"));
    }

    // The remember file keeps the password only when remember or auto-login is on. SaveCredentials is called with a
    // language: with none it reads the current one, which needs WPF.
    [Theory]
    [InlineData(false, "")]
    [InlineData(true, "pw")]
    public async Task SaveCredentials_KeepsThePasswordOnDiskOnlyWhenRemembered(bool remember, string stored)
    {
        AuthUtility.AgilityRememberPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "remember");
        var auth = new AuthControlRoom();
        await (Task)typeof(AuthControlRoom).GetMethod("SaveCredentials", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(auth, new object[] { "ana", "pw", remember, false, "En" });

        var lines = File.ReadAllLines(AuthUtility.AgilityRememberPath);
        Assert.Equal("ana", ServiceEncryption.InternalEncryption.Decrypt(lines[0]));
        Assert.Equal(stored, ServiceEncryption.InternalEncryption.Decrypt(lines[1]));
    }
}
