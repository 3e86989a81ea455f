using System.Threading;
using System.Threading.Tasks;
using AgilityFramework;
using AgilityOAuth2;
using Xunit;

public class OAuth2ServiceTests
{
    private static OAuth2Service Service(ControlRoomStandIn server) =>
        new OAuth2Service(new AgilityConnection(null, new[] { server.Address }, false), new CancellationTokenSource());

    [Fact]
    public async Task ReLoginAsync_SendsTheTokenToRevalidate_AndHandsBackTheUserOrTheWholeRefusal()
    {
        using (var server = new ControlRoomStandIn((request, body) =>
                   request.Url.AbsolutePath != "/token/revalidate" ? string.Empty
                   : request.QueryString["token"] == "good" ? "{\"success\":true,\"Username\":\"ana\",\"Token\":\"good\"}"
                   : "{\"success\":false,\"error\":\"expired\"}"))
        {
            var service = Service(server);
            var user = await service.ReLoginAsync("agilitystudio", "good");
            Assert.True(user.success);
            Assert.Equal("ana", user.Username);
            Assert.Contains("GET /token/revalidate?token=good|Bearer good|", server.Requests);

            var refused = await service.ReLoginAsync("agilitystudio", "old");
            Assert.False(refused.success);
            Assert.Equal("{\"success\":false,\"error\":\"expired\"}", refused.error);

            var count = server.Requests.Count;
            Assert.False((await service.ReLoginAsync("agilitystudio", string.Empty)).success);
            Assert.Equal(count, server.Requests.Count);
        }
    }

    [Fact]
    public async Task LoginAsync_PollsTheServerUntilItHandsTheUser_AndLogsNoTokenWhenNoBrowserOpens()
    {
        var log = new AgilityLog.Log(AgilityLog.Log.AgilityApplication.System, false, System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.Guid.NewGuid().ToString("N")));
        using (var server = new ControlRoomStandIn((request, body) =>
                   request.RawUrl.StartsWith("/visitor") ? "{\"success\":true,\"Username\":\"ana\",\"Token\":\"t\"}" : string.Empty))
        {
            var user = await Service(server).LoginAsync("agilitystudio", "visitor", "hash");

            Assert.True(user.success);
            Assert.Equal("ana", user.Username);
            Assert.Single(server.Requests, r => r.StartsWith("GET /visitoragilitystudio"));
            // No browser here: the failed launch is logged, without the login token.
            Assert.Contains(server.Address, System.IO.File.ReadAllText(log.LastLogName));
            Assert.DoesNotContain("visitor", System.IO.File.ReadAllText(log.LastLogName));
        }
    }
}
