namespace ElmeRo
{
  using dnlib.DotNet;
  using ElmeRo.Attributes;
  using System.Collections.Generic;
  using System.IO;
  using System.Linq;

  /// <summary>
  /// Tools for extracting commands from installation dll
  /// </summary>
  internal static class CadCommandExtractor
  {
    /// <summary>
    /// Gets available cad commands from installation dll file.
    /// <para>It goes through all classes and methods with the
    /// <see cref="CadCommandContainerAttribute"/> and
    /// CommandMethod attribute.</para>
    /// </summary>
    /// <returns>list of commands</returns>
    /// <exception cref="AcadLoaderException"></exception>
    internal static IEnumerable<string> GetCommands(string installationDllPath)
    {
      if (!File.Exists(installationDllPath))
        throw new AcadLoaderException(InstallationErrorCode.CadDllNotFound);

      var commandMethods = ModuleDefMD
      .Load(installationDllPath, ModuleDef.CreateModuleContext())
        .GetTypes()
        .Where(cls => ClassIsCommandContainer(cls))
        .SelectMany(cls => cls.Methods)
        .Where(m => MethodIsCadCommand(m))
        .ToList();

      var commands = new List<string>();

      foreach (var m in commandMethods)
      {
        CustomAttribute commandAtr = m.CustomAttributes
          .First(atr => AttributeIsCommandMethod(atr));

        if (commandAtr.ConstructorArguments
          .Any())
        {
          commands.Add(commandAtr
            .ConstructorArguments
            .First()
            .Value.ToString());
        }
      }

      return commands;
    }

    private static bool ClassIsCommandContainer(TypeDef cls)
    {
      if (cls.IsClass
        && cls.HasCustomAttributes)
      {
        return cls.CustomAttributes
          .Any(atr => (atr.TypeFullName.Equals(typeof(CadCommandContainerAttribute).FullName)));
      }

      return false;
    }

    private static bool MethodIsCadCommand(MethodDef method)
    {
      if (method.HasCustomAttributes)
        return method.CustomAttributes.Any(atr => AttributeIsCommandMethod(atr));

      return false;
    }

    /// <summary>
    /// check if attribute if type of <see cref="Autodesk.AutoCAD.Runtime.CommandMethodAttribute"/>
    /// <para>CommandMethodAttribute resides in assemblies like -acdbmgd.dll-
    /// and many more. We dont want to load it for just checking
    /// its attribute so we comparing its name.</para>
    /// </summary>
    /// <param name="atr"></param>
    /// <returns></returns>
    internal static bool AttributeIsCommandMethod(CustomAttribute atr)
      => atr.TypeFullName.Contains("CommandMethodAttribute");
  }
}
