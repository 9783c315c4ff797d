' The grid's own tests reach its internal members (the custom filter dialog's setup and showing).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("InfragisticsWinUltraWinGrid.Tests")>
