' Declares the delegate types for the completion events of three asynchronous web service calls
' (add, modify and remove). Each handler receives the sender and a typed event args object that
' carries the result or the error of its call.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsAcusesContabilidadElectronica
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>  _
    Public Delegate Sub AgregarAcuseCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarAcuseCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>  _
    Public Delegate Sub ModificarAcuseCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarAcuseCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>  _
    Public Delegate Sub BajaAcuseCompletedEventHandler(ByVal sender As Object, ByVal e As BajaAcuseCompletedEventArgs)
    
End Namespace
