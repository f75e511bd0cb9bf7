' Loads XML from a file or a string reader into an XPathDocument and offers a cursor over the
' nodes a path matches. FindFirst builds the iterator and FindNext advances it. Name, Value and
' Current read the node under the iterator, so FindFirst must be called first. Load errors are
' shown in a message box and not rethrown.
Option Explicit On
Option Strict On
Imports System.IO

Public Class clsXMLNavigator

    Private XPN As XPath.XPathNavigator
    Private XPNI As XPath.XPathNodeIterator
    Private pPath As String

    Public Sub New(ByVal Filename As String)
        MyBase.New()
        Try
            Me.Initialize(Filename)
        Catch Ex As Exception
            MsgBox(Ex.ToString)
        End Try
    End Sub

    Public Sub New(ByVal XMLStringReader As System.IO.StringReader)
        MyBase.New()
        Try
            Me.Initialize(XMLStringReader)
        Catch Ex As Exception
            MsgBox(Ex.ToString)
        End Try
    End Sub

    Private Sub Initialize(ByVal filename As String)
        Try

            ' The whole file is read into memory and wrapped in a StringReader, so both
            ' constructors share one parsing path.
            Dim Fs As StreamReader = System.IO.File.OpenText(filename)
            Dim Strin As String = Fs.ReadToEnd
            Fs.Close()

            Dim SR As System.IO.StringReader
            SR = New System.IO.StringReader(Strin)
            Initialize(SR)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Initialize(ByVal sr As System.IO.StringReader)
        Try
            Dim TR As System.IO.TextReader
            TR = sr
            Dim xmlDoc As New XPath.XPathDocument(TR)
            XPN = xmlDoc.CreateNavigator()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Function FindFirst(ByVal Path As String) As Boolean
        pPath = Path
        ' The descendant axis matches at any depth, so "Route" finds every Route element. Each
        ' call replaces the iterator and discards the earlier position.
        XPNI = XPN.Select("descendant::" & pPath)
        Return Me.FindNext()
    End Function

    Public Function FindNext() As Boolean
        ' Returns False once the matches are exhausted.
        FindNext = XPNI.MoveNext()
    End Function

    Public Function Name() As String
        Name = XPNI.Current.Name
    End Function

    Public Function Value() As String
        ' For an element, the XPath value is the concatenated text of all its descendants.
        Value = XPNI.Current.Value
    End Function

    Public Function Current() As XPath.XPathNavigator
        Current = XPNI.Current
    End Function

End Class
