' The tests of the controls check the grid's rules and the text boxes' parsing through their Friend members.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CloudStreet.WinForms.Tests")>
