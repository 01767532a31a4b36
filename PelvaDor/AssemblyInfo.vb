' Version de l'application (gPPCTelvitia.appVersion), comparée à la VERSION des bases de tournée.
<Assembly: System.Reflection.AssemblyTitle("PelvaDor")>
<Assembly: System.Reflection.AssemblyVersion("10.0.0.0")>
