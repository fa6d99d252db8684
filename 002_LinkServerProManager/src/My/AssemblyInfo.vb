' Assembly information read by My.Application.Info (the project sets GenerateAssemblyInfo to false).
<Assembly: System.Reflection.AssemblyTitle("LinkServerPro Manager")>
<Assembly: System.Reflection.AssemblyDescription("Administration of the link server")>
<Assembly: System.Reflection.AssemblyCompany("OM")>
<Assembly: System.Reflection.AssemblyProduct("LinkServerPro Manager")>
<Assembly: System.Reflection.AssemblyCopyright("Copyright (c) OM")>
<Assembly: System.Runtime.InteropServices.ComVisible(False)>
<Assembly: System.Reflection.AssemblyVersion("1.0.0.0")>
<Assembly: System.Reflection.AssemblyFileVersion("1.0.0.0")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("LinkServerProManager.Tests")>
