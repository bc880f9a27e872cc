''' <summary>
''' Handler signature for activate-completed events, taking the sender and a
''' clsActivateCompletedEventArgs.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
  Public Delegate Sub delegateActivateCompletedHandler(ByVal sender As Object, ByVal e As clsActivateCompletedEventArgs)
