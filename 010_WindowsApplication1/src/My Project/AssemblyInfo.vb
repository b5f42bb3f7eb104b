' Module1 and the forms' controls are Friend: the tests reach them.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WindowsApplication1.Tests")>
