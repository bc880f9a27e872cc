Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("GarroVik.SRG.Tests")>
