' Declares the completion-callback delegates for remote operations, grouped by service namespace:
' the IMSS and SAT mailboxes, wsConstanciaFiscalSAT, wsDIOT, wsDyPAnuales, wsDyPDefOProv,
' wsMetadata and wsOpinionCumplimiento. Every delegate has the same two-parameter shape, the
' sender typed as Object and an args type belonging to that one operation, so a handler's
' signature decides which completion it can be attached to. The delegates hold no state and impose
' no call order; they only fix signatures. Option Strict Off permits late binding and implicit
' narrowing conversions in this file, while Option Explicit On still requires every variable to be
' declared.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsBuzonIMSS

    ''' <summary>
    ''' The IMSS mailbox namespace declares only the Baja and Modificar completions here, each
    ''' paired with its own args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub BajaBuzonIMSSCompletedEventHandler(ByVal sender As Object, ByVal e As BajaBuzonIMSSCompletedEventArgs)

    ''' <summary>
    ''' Each operation gets its own delegate so that its args type can carry that operation's own
    ''' result. The IMSS add completion stands in wsBuzonIMSS/CompletedEventHandlers.vb.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub ModificarBuzonIMSSCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarBuzonIMSSCompletedEventArgs)

End Namespace

Namespace wsBuzonSAT

    ''' <summary>
    ''' The SAT mailbox declares add, delete and modify completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub AgregarBuzonSATCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarBuzonSATCompletedEventArgs)

    ''' <summary>
    ''' Baja and Modificar follow the same sender-and-args shape as the Agregar delegate above; only
    ''' the args type changes between the three.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub BajaBuzonSATCompletedEventHandler(ByVal sender As Object, ByVal e As BajaBuzonSATCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub ModificarBuzonSATCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarBuzonSATCompletedEventArgs)

End Namespace

Namespace wsConstanciaFiscalSAT

    ''' <summary>
    ''' In this namespace the deletion completion is named BajaAcuse rather than after Constancia,
    ''' so code handling the delete must look for that name, not for a BajaConstancia counterpart of
    ''' the add and modify delegates.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub AgregarConstanciaCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarConstanciaCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub BajaAcuseCompletedEventHandler(ByVal sender As Object, ByVal e As BajaAcuseCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub ModificarConstanciaCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarConstanciaCompletedEventArgs)

End Namespace

Namespace wsDIOT

    ''' <summary>
    ''' wsDIOT repeats the Agregar, Baja and Modificar trio, with one args type per operation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub AgregarDIOTCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarDIOTCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub BajaDIOTCompletedEventHandler(ByVal sender As Object, ByVal e As BajaDIOTCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub ModificarDIOTCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarDIOTCompletedEventArgs)

End Namespace

Namespace wsDyPAnuales

    ''' <summary>
    ''' The annual declarations use Eliminar for the delete completion, where the mailbox, DIOT and
    ''' opinion services use Baja.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub AgregarAnualCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarAnualCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub EliminarAnualCompletedEventHandler(ByVal sender As Object, ByVal e As EliminarAnualCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub ModificarAnualCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarAnualCompletedEventArgs)

End Namespace

Namespace wsDyPDefOProv

    ''' <summary>
    ''' As with the annual set, deletion here is Eliminar, and all three delegates share the
    ''' DefinitivoYProvisional suffix in both delegate and args names.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub AgregarDefinitivoYProvisionalCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarDefinitivoYProvisionalCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub EliminarDefinitivoYProvisionalCompletedEventHandler(ByVal sender As Object, ByVal e As EliminarDefinitivoYProvisionalCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")>
    Public Delegate Sub ModificarDefinitivoYProvisionalCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarDefinitivoYProvisionalCompletedEventArgs)

End Namespace

Namespace wsMetadata

    ''' <summary>
    ''' wsMetadata declares a single completion, for ActualizarEstatusFacturaMetadata; this
    ''' namespace has no add or delete counterpart.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub ActualizarEstatusFacturaMetadataCompletedEventHandler(ByVal sender As Object, ByVal e As ActualizarEstatusFacturaMetadataCompletedEventArgs)

End Namespace

Namespace wsOpinionCumplimiento

    ''' <summary>
    ''' The opinion set mirrors the SAT mailbox, with Agregar, Baja and Modificar each bound to its
    ''' own args type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub AgregarOpinionCumplimientoCompletedEventHandler(ByVal sender As Object, ByVal e As AgregarOpinionCumplimientoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub BajaOpinionCumplimientoCompletedEventHandler(ByVal sender As Object, ByVal e As BajaOpinionCumplimientoCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9221.0")>
    Public Delegate Sub ModificarOpinionCumplimientoCompletedEventHandler(ByVal sender As Object, ByVal e As ModificarOpinionCumplimientoCompletedEventArgs)

End Namespace
