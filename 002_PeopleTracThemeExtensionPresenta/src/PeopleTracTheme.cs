/*
 * Supplies a LightSwitch theme through a MEF export, whose Id and Version properties return the
 * two constants below.
 */
using System;
using System.ComponentModel.Composition;
using Microsoft.LightSwitch.Theming;

namespace PeopleTracThemeExtension.Presentation.Themes
{
    [Export(typeof(ITheme))]
    [Theme(ThemeId, ThemeVersion)]
    internal class PeopleTracTheme : ITheme
    {
        internal const string ThemeId = "PeopleTracThemeExtension:PeopleTracTheme";
        internal const string ThemeVersion = "1.0";

        public Uri ColorAndFontScheme
        {
            // Each read builds a new relative Uri that points to a XAML resource inside the client
            // assembly, which holds the theme's colours and fonts.
            get { return new Uri("/PeopleTracThemeExtension.Client;component/Presentation/Themes/PeopleTracTheme.xaml", UriKind.Relative); }
        }

        public string Id
        {
            get { return ThemeId; }
        }

        public string Version
        {
            get { return ThemeVersion; }
        }
    }
}
