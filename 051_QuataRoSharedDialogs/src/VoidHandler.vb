''' <summary>
''' A call without arguments or result, handed to Invoke and BeginInvoke.
''' </summary>
Public Delegate Sub VoidHandler()
