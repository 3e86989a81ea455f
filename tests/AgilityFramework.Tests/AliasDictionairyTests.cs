using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using Xunit;

namespace AgilityFramework.Tests
{
    public class AliasDictionairyTests
    {
        private class CountStep : IProcessStep
        {
            public Guid? ProcessStepId { get; set; } = Guid.NewGuid();

            public string Result { get; set; }
        }

        [Fact]
        public void RegisterOutputs_CopiesStepOutputToGlobalVariable_AndFlagsWrongType()
        {
            var step = new CountStep { Result = "42" };
            var errors = new List<string>();
            EventHandler<string> onError = (sender, message) => errors.Add(message);
            AliasDictionairy.OnVariableTypeError += onError;
            AliasDictionairy.Variables = new List<Variable> { new Variable { Name = "count", Type = "Number" } };
            AliasDictionairy.GetAliasIdToAliasDictionaryInstance = new Dictionary<AliasId, string>
            {
                { new AliasId(null, step.ProcessStepId, nameof(CountStep.Result)), Constants.SigGlobalVarible + "count" }
            };

            try
            {
                AliasDictionairy.RegisterOutputs2(step, Guid.Empty);
                Assert.Equal("42", AliasDictionairy.GetGlobalVariables["count"]);
                Assert.Empty(errors);

                step.Result = "many";
                AliasDictionairy.RegisterOutputs2(step, Guid.Empty);
                Assert.Equal("0", AliasDictionairy.GetGlobalVariables["count"]);
                Assert.Single(errors);
            }
            finally
            {
                AliasDictionairy.OnVariableTypeError -= onError;
                AliasDictionairy.Clear();
            }
        }

        [Theory]
        [InlineData("Boolean", "yes", false, "False")]
        [InlineData("Json", "{\"a\":1}", true, "{\"a\":1}")]
        [InlineData("Xml", "<a>", false, "<xmlString></xmlString>")]
        [InlineData("String", null, true, "")]
        public void ValidateTypeVariable_ChecksTheValueAgainstTheVariableType(string type, string input, bool valid, string value)
        {
            var isValid = AliasDictionairy.ValidateTypeVariable(new Variable { Name = "v", Type = type }, input,
                out var result, out var reportedType);

            Assert.Equal(new object[] { valid, value, type }, new object[] { isValid, result, reportedType });
        }

        [Fact]
        public void DoubleDictionary_MapsAliasAndNameBothWays()
        {
            var alias = new AliasId(Guid.NewGuid(), Guid.NewGuid(), "Output");
            var map = new DoubleDictionary();
            map.Add(new KeyValuePair<AliasId, string>(alias, "total"));

            Assert.Equal("total", ((IDictionary<AliasId, string>)map)[new AliasId(alias.SequenceGuid, alias.StepGuid, "Output")]);
            Assert.Equal(alias, ((IDictionary<string, AliasId>)map)["total"]);
            Assert.Throws<ArgumentException>(() => map.Add(new KeyValuePair<AliasId, string>(new AliasId(null, null, "Other"), "total")));

            // The same guid as sequence of one alias and as step of another gives the same hash: still two aliases.
            var swapped = new AliasId(null, alias.SequenceGuid, "Output");
            map.Add(new KeyValuePair<AliasId, string>(new AliasId(alias.SequenceGuid, null, "Output"), "first"));
            map.Add(new KeyValuePair<AliasId, string>(swapped, "second"));
            Assert.Equal("second", ((IDictionary<AliasId, string>)map)[swapped]);
        }

        [Fact]
        public void FilteredPropertyInfo_SavedAndLoaded_KeepsThePropertyType()
        {
            var serializer = new XmlSerializer(typeof(FilteredPropertyInfo));
            var text = new StringWriter();
            serializer.Serialize(text, new FilteredPropertyInfo(typeof(CountStep).GetProperty(nameof(CountStep.Result)), new CountStep { Result = "42" }));

            var loaded = (FilteredPropertyInfo)serializer.Deserialize(new StringReader(text.ToString()));

            Assert.Equal(new object[] { "Result", "42", typeof(string) }, new object[] { loaded.Name, loaded.Value, loaded.PropertyType });
        }
    }
}
