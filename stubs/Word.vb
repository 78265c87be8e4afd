' Stand-in for Microsoft Word, a program that is not on this machine and is not rebuilt: only what the
' plug-in calls on the running Word and what the example host needs to open a document whose pictures
' link to files. Linked paths are the host's Windows paths, mapped as KDSDK.Host.LocalPath maps them.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Word

    ''' <summary>
    ''' Starting it makes it the running Word, that GetObject(Nothing, "Word.Application") finds;
    ''' Quit ends that.
    ''' </summary>
    Public Class Application
        Private oActiveDocument As Document

        Public Sub New()
            AppDomain.CurrentDomain.SetData("Word.Application", Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public Property Visible As Boolean

        Public ReadOnly Property ActiveDocument As Document
            Get
                If oActiveDocument Is Nothing Then Throw New COMException("This command is not available because no document is open.")
                Return oActiveDocument
            End Get
        End Property

        ' Documents.Add: the new empty document becomes the active one.
        Public ReadOnly Property Documents As Application
            Get
                Return Me
            End Get
        End Property

        Public Function Add() As Document
            oActiveDocument = New Document
            Return oActiveDocument
        End Function

        Public Sub Quit()
            AppDomain.CurrentDomain.SetData("Word.Application", Nothing)
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Property Shapes As New Shapes
    End Class

    Public Class Shapes
        Private ReadOnly oItems As New List(Of Shape)

        Public ReadOnly Property Count As Integer
            Get
                Return oItems.Count
            End Get
        End Property

        ' Index runs from 1.
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Shape
            Get
                Return oItems(Index - 1)
            End Get
        End Property

        Public Function AddPicture(ByVal FileName As String, ByVal LinkToFile As Boolean) As Shape
            Dim oShape As New Shape
            If LinkToFile Then
                oShape.LinkFormat = New LinkFormat(oShape, FileName)
            Else
                oShape.Picture = File.ReadAllBytes(KDSDK.Host.LocalPath(FileName))
            End If
            oItems.Add(oShape)
            Return oShape
        End Function
    End Class

    Public Class Shape
        ' Nothing for a picture that is not linked.
        Public Property LinkFormat As LinkFormat
        Public Property Picture As Byte()
    End Class

    Public Class LinkFormat
        Private ReadOnly oShape As Shape
        Public ReadOnly Property SourceFullName As String

        Public Sub New(ByVal oLinkedShape As Shape, ByVal sFileName As String)
            oShape = oLinkedShape
            SourceFullName = sFileName
        End Sub

        ' Reads the linked file into the picture and drops the link; a missing file throws.
        Public Sub BreakLink()
            oShape.Picture = File.ReadAllBytes(KDSDK.Host.LocalPath(SourceFullName))
            oShape.LinkFormat = Nothing
        End Sub
    End Class

End Namespace
