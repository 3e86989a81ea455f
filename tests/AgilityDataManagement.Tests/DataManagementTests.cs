using System;
using System.IO;
using System.Collections.Generic;
using AgilityDataManagement.Models.Machine;
using AgilityDataManagement.Models.MenuAgility;
using AgilityDataManagement.Models.User;
using Newtonsoft.Json;
using Xunit;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityDataManagement.Tests
{
    public class DataManagementTests
    {
        [Fact]
        public void Configuration_ChangedSection_IsSavedEncryptedAndReloaded()
        {
            var path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "AgilityConfiguration.CFG");
            var data = new DataManagement(path);

            data.AgilityConfiguration.MenuSettings = new MenuSettings { ProxyServer = "http://127.0.0.1:3128", UseProxy = true };

            var saved = File.ReadAllText(path);
            Assert.DoesNotContain("127.0.0.1", saved);
            Assert.Contains("127.0.0.1:3128", InternalEncryption.Decrypt(saved));

            data.AgilityConfiguration.UserSettings.Username = "ana";
            Assert.True(data.SaveToConfigurationFile());

            var reloaded = new DataManagement(path).AgilityConfiguration;
            Assert.Equal("http://127.0.0.1:3128", reloaded.MenuSettings.ProxyServer);
            Assert.Equal("ana", reloaded.UserSettings.Username);
        }

        [Fact]
        public void ControlRoom_ValidVaultResponse_IsCachedAndGivesSecureData()
        {
            var payload = "{\"Id\":\"1\",\"Name\":\"vault\",\"Secure_Automation\":[{\"Key\":\"user\",\"Value\":\"a/b\"}],\"Master_Key\":\"mk\"}";
            var response = JsonConvert.SerializeObject(new { Success = true, Code = "SUCCESS", data = ControlRoomEncryption.Encrypt(payload) });
            var connection = new ControlRoomConnection();

            Assert.True(connection.IsValidResponse(response, "HASH1", out var vault));
            Assert.Equal("%Secure{\"_ENTERPRISE_MASTER_KEY\":\"mk\",\"Credential\":[{\"Name\":\"user\",\"Value\":\"a\\/b\"}]}%",
                connection.GetData(vault));
            Assert.True(connection.IsValidResponse(string.Empty, "HASH1", out var cached));
            Assert.Same(vault, cached);

            Assert.True(connection.IsValidResponse("{\"Success\":true,\"Code\":\"SUCCESS\"}", "HASH3", out _));
            Assert.False(connection.IsValidResponse("{\"Success\":false,\"Code\":\"DENIED\"}", "HASH2", out _));
            Assert.False(connection.IsValidResponse("not json", "HASH2", out _));
            Assert.Equal(string.Empty, connection.GetData(new PasswordVault { data = ControlRoomEncryption.Encrypt("[broken") }));
        }
    
        [Fact]
        public void Machine_GetAutomation_FindsByIdFirstThenByFileName()
        {
            var invoices = new Automation { Id = 7, Name = "Invoices", FileName = "Invoices.agt" };
            var payroll = new Automation { Id = 8, Name = "Payroll", FileName = "Payroll.agt" };
            var machine = new Machine { Groups = new List<Group> { new Group(), new Group { Automations = new List<Automation> { invoices, payroll } } } };

            Assert.Same(payroll, machine.GetAutomation("Invoices.agt", 8));
            Assert.Same(invoices, machine.GetAutomation("Invoices.agt", 0));
            Assert.Null(machine.GetAutomation("Other.agt", 0));
            Assert.Null(new Machine().GetAutomation("Invoices.agt", 0));
        }
    }
}
