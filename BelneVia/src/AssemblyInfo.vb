Imports System
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("CxFmCommon")> 
<Assembly: AssemblyProduct("CxFmCommon")> 
<Assembly: AssemblyCompany("Microsoft")> 
<Assembly: AssemblyCopyright("Copyright © Microsoft 2019")> 
<Assembly: ObfuscateAssembly(True, StripAfterObfuscation:=False)> 
<Assembly: AssemblyVersion("1.0.0.0")> 
<Assembly: AssemblyFileVersion("1.0.0.0")> 
<Assembly: Guid("695EAF4D-7863-4558-A36E-2FE92BEF0599")> 
<Assembly: ComVisible(False)> 
