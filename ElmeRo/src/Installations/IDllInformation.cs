/*
 * Read-only view of one DLL entry: its paths, product and CAD data, and the tests that decide how
 * it is installed.
 */
using System;

namespace ElmeRo.Installations
{
    public interface IDllInformation
    {
        String DllInstallationPath { get; }
        String ProductName { get; }
        String Version { get; }
        String CadProgram { get; }
        String SimplePath { get; }
        Int32 LOADCTRLS { get; }

        Boolean SupportsRegistryEditor();
        Boolean IsAcad();
        Boolean IsZwcad();
        Boolean IsProgeCad();
        Boolean IsAcad2012();
        Boolean IsAcad2013();
        Boolean IsGstarCAD();
    }
}
