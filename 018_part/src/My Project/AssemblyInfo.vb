' The VB test project reaches the part's Friend types.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("App.Tests")>
