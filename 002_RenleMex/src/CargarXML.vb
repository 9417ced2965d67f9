' Declares an empty class with no members, so it holds no state and runs no code.
Imports System.Web.Services.Description

Public Class CargarXML

End Class
