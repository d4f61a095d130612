// Stand-in for LightSwitch's theming types, which its host's SDK holds and no registry serves.
// It holds only what a theme extension uses: the ITheme contract and the Theme export metadata.
using System;
using System.ComponentModel.Composition;

namespace Microsoft.LightSwitch.Theming
{
    public interface ITheme
    {
        Uri ColorAndFontScheme { get; }

        string Id { get; }

        string Version { get; }
    }

    // Its Id and Version become the metadata of the class's export, so that a host can pick a theme
    // before it creates one.
    [MetadataAttribute]
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class ThemeAttribute : Attribute
    {
        public ThemeAttribute(string id, string version)
        {
            Id = id;
            Version = version;
        }

        public string Id { get; private set; }

        public string Version { get; private set; }
    }
}
