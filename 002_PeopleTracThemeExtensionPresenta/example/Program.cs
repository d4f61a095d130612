/*
 * Loads the client assembly of the theme extension into a MEF container. It picks the ITheme
 * export whose "Id" metadata equals the first argument, then prints that theme's id, version and
 * scheme URI. It then reads the scheme resource named by that URI from its assembly and writes the
 * resource to the console. It returns 1 when no export matches and 0 otherwise.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.LightSwitch.Theming;

namespace PeopleTracThemeExtension.Example
{
    // Does the host's part: finds the theme by its id among the extension's exports and opens its scheme.
    internal static class Program
    {
        private static int Main(string[] args)
        {
            // themeId is never null, so the Equals call in the filter is safe even when no
            // argument is given.
            string themeId = args.Length > 0 ? args[0] : "";

            using (CompositionContainer container = new CompositionContainer(new AssemblyCatalog(Assembly.Load("PeopleTracThemeExtension.Client"))))
            {
                Lazy<ITheme, IDictionary<string, object>> export = container.GetExports<ITheme, IDictionary<string, object>>()
                    .FirstOrDefault(e => themeId.Equals(e.Metadata["Id"]));
                if (export == null)
                {
                    Console.Error.WriteLine("No theme: " + themeId);
                    return 1;
                }

                ITheme theme = export.Value;
                Console.WriteLine("Id: " + theme.Id);
                Console.WriteLine("Version: " + theme.Version);
                Console.WriteLine("ColorAndFontScheme: " + theme.ColorAndFontScheme);

                // "/Assembly;component/Path": the resource named Path in the assembly named Assembly.
                string[] parts = theme.ColorAndFontScheme.OriginalString.TrimStart('/').Split(new[] { ";component/" }, StringSplitOptions.None);
                // For example, "/Asm;component/Themes/S.xaml" splits into "Asm" and
                // "Themes/S.xaml", the assembly to load and the resource to open.
                using (StreamReader reader = new StreamReader(Assembly.Load(parts[0]).GetManifestResourceStream(parts[1])))
                {
                    Console.Write(reader.ReadToEnd());
                }
            }

            return 0;
        }
    }
}
