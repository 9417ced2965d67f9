' Declares the delegate type for the completion event of the asynchronous add call to the mailbox
' web service.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsBuzonIMSS
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>  _
    Public Delegate Sub AgregarBuzonIMSSCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarBuzonIMSSCompletedEventArgs)

End Namespace
