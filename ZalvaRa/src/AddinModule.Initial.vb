' Extends the partial AddinModule class, an Add-in Express add-in module, with a private Initial
' routine whose body is empty, so calling it has no effect.
Imports AddinExpress.MSO

Imports Excel = Microsoft.Office.Interop.Excel
Imports MSForms = Microsoft.Office.Interop.MSForms
Imports System.Windows.Forms
Imports JALRAREN.ZipStream.Utilities
Imports JALRAREN.Data.Services.ZipStream
Imports JALRAREN.Utilities
Imports JALRAREN.Data.Entities.ZipStream
Imports AddinExpress.MSO.Tools
Imports JALRAREN.ZipStream.UserInterface.Forms
Imports JALRAREN.ZipStream.UserInterface

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Because it is private, only code inside AddinModule can call it, including code in the
    ''' class's other partial files.
    ''' </summary>
    Private Sub Initial()

    End Sub

End Class
