/*
 * Through MEF, checks that the client assembly exports exactly one ITheme and that its metadata
 * agrees with the created instance on Id and Version. It also checks that the scheme URI, split
 * the same way as in the example program, leads to an XML resource whose root is
 * ResourceDictionary.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using System.Reflection;
using System.Xml.Linq;
using Microsoft.LightSwitch.Theming;
using Xunit;

namespace PeopleTracThemeExtension.Tests
{
    public class PeopleTracThemeTests
    {
        [Fact]
        public void HostFindsThemeAndItsScheme()
        {
            using (CompositionContainer container = new CompositionContainer(new AssemblyCatalog(Assembly.Load("PeopleTracThemeExtension.Client"))))
            {
                // Assert.Single fails on zero exports or on more than one, so adding a second
                // theme breaks this test.
                Lazy<ITheme, IDictionary<string, object>> export = Assert.Single(container.GetExports<ITheme, IDictionary<string, object>>());
                Assert.Equal("PeopleTracThemeExtension:PeopleTracTheme", export.Metadata["Id"]);
                Assert.Equal("1.0", export.Metadata["Version"]);
                // The metadata comes from the class attribute and these values come from the
                // instance, so checking both catches the two drifting apart.
                Assert.Equal("PeopleTracThemeExtension:PeopleTracTheme", export.Value.Id);
                Assert.Equal("1.0", export.Value.Version);

                string[] parts = export.Value.ColorAndFontScheme.OriginalString.TrimStart('/').Split(new[] { ";component/" }, StringSplitOptions.None);
                // A missing resource or malformed XML makes this line throw, which fails the test.
                XDocument scheme = XDocument.Load(Assembly.Load(parts[0]).GetManifestResourceStream(parts[1]));
                Assert.Equal("ResourceDictionary", scheme.Root.Name.LocalName);
            }
        }
    }
}
