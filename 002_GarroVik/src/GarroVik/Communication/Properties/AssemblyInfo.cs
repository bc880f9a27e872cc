using System.Runtime.CompilerServices;

// The tests reach the parsers' and flash data's internal members.
[assembly: InternalsVisibleTo("GarroVik.Communication.Tests")]
