' STAND-IN for Microsoft Office (Word, Excel, PowerPoint, Publisher) and OpenOffice automation,
' which cannot run here. Only the members that Form1 calls: each Application carries the ProgId that
' CreateObject asks for, and saving writes an empty file at the given path, so the archived document
' exists. com.sun.star.ServiceManager stands in for the OpenOffice service manager used by OOoTools.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Word
    <ProgId("Word.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As New Documents
        ''' <summary>
        ''' Activate does nothing in this stub; in Word it brings the application's window to the
        ''' front.
        ''' </summary>
        Public Sub Activate()
        End Sub
    End Class
    Public Class Documents
        Public Function Add() As Document
            Return New Document
        End Function
    End Class
    Public Class Document
        Public Sub SaveAs(ByVal FileName As Object, Optional ByVal FileFormat As Object = Nothing)
            File.WriteAllBytes(FileName, New Byte() {})
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Excel
    <ProgId("Excel.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As New Workbooks
    End Class
    Public Class Workbooks
        Public Function Add() As Workbook
            Return New Workbook
        End Function
    End Class
    Public Class Workbook
        Public Sub SaveAs(ByVal Filename As Object, Optional ByVal FileFormat As Object = Nothing)
            File.WriteAllBytes(Filename, New Byte() {})
        End Sub
    End Class
    Public Class Worksheet
    End Class
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Enum PpSaveAsFileType
        ppSaveAsPresentation = 1
    End Enum
    <ProgId("Powerpoint.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Presentations As New Presentations
    End Class
    Public Class Presentations
        Public Function Add(Optional ByVal WithWindow As Boolean = True) As Presentation
            Return New Presentation
        End Function
    End Class
    Public Class Presentation
        Public Sub SaveAs(ByVal FileName As String, Optional ByVal FileFormat As PpSaveAsFileType = PpSaveAsFileType.ppSaveAsPresentation)
            File.WriteAllBytes(FileName, New Byte() {})
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Publisher
    Public Enum PbFileFormat
        pbFilePublication = 1
    End Enum
    <ProgId("Publisher.Application")>
    Public Class Application
        Public ReadOnly Property ActiveWindow As New Window
        Public ReadOnly Property ActiveDocument As New Document
    End Class
    Public Class Window
        Public Property Visible As Boolean
    End Class
    Public Class Document
        Public Sub SaveAs(ByVal Filename As String, Optional ByVal Format As PbFileFormat = PbFileFormat.pbFilePublication, Optional ByVal AddToRecentFiles As Boolean = True)
            File.WriteAllBytes(Filename, New Byte() {})
        End Sub
    End Class
End Namespace

Namespace com.sun.star
    <ProgId("com.sun.star.ServiceManager")>
    Public Class ServiceManager
        Public Function createInstance(ByVal nome As String) As Object
            ' Any other service name gives Nothing in this stub, whereas the OpenOffice service
            ' manager creates the named service.
            If nome = "com.sun.star.frame.Desktop" Then Return New Desktop
            Return Nothing
        End Function
    End Class
    Public Class Desktop
        Public Function loadComponentFromURL(ByVal url As String, ByVal frame As String, ByVal flags As Integer, ByVal args As Object()) As Object
            Return New Component
        End Function
    End Class
    Public Class Component
        Public ReadOnly Property Sheets As New Sheets
        ''' Writes the document to the file:/// url as a file path.
        Public Sub storeToURL(ByVal url As String, ByVal args As Object())
            File.WriteAllBytes(url.Substring("file:///".Length), New Byte() {})
        End Sub
        ''' <summary>
        ''' Close does nothing in this stub; in OpenOffice it closes the document.
        ''' </summary>
        Public Sub Close(ByVal deliver As Boolean)
        End Sub
    End Class
    Public Class Sheets
        ''' <summary>
        ''' Returns a plain Object in this stub, whereas OpenOffice gives the spreadsheet at that
        ''' index.
        ''' </summary>
        Public Function getByIndex(ByVal indice As Integer) As Object
            Return New Object
        End Function
    End Class
End Namespace
