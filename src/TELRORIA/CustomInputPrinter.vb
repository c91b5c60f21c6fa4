' Prints a plain-text summary of an FSASystem through the Windows Forms printing events.
' InputPrinter.Initalize creates one PrintDocument, hooks its four print events to overridable
' handlers and hands the document back to the caller. Dispose unhooks the handlers and releases
' the document, so an instance holds at most one document at a time. BasicInputPrinter builds all
' the text in BeginPrint, PrintPage then draws it page by page from a shared reader and a one-line
' lookahead buffer, and EndPrint closes both. Image_Identifier copies a tagged image's key and
' caption and shows the caption through ToString.
Imports System.Text

Public Class Image_Identifier
    Public key As String
    Public name As String

    Sub New()
        name = ""
        key = ""
    End Sub

    Sub New(ByRef source As tagged_image)
        name = source.Caption
        key = source.Key
    End Sub

    Public Overrides Function ToString() As String
        Return name
    End Function
End Class

Public MustInherit Class InputPrinter
    Implements IDisposable

    Protected MyPrintDocument As Printing.PrintDocument
    Protected Initalized As Boolean
    Protected MyAttachedSystem As FSASystem

    ''' <summary>
    ''' Throws on a second call until Dispose has reset Initalized, so one instance never wires two
    ''' documents. The returned document is the one whose events drive the handlers below.
    ''' </summary>
    Public Function Initalize(ByVal OwnerSystem As FSASystem) As Printing.PrintDocument
        If Initalized Then
            Throw New ApplicationException("Printing Resources Already Allocated.")
        End If
        MyPrintDocument = New Printing.PrintDocument
        AddHandler MyPrintDocument.PrintPage, AddressOf PrintPage
        AddHandler MyPrintDocument.BeginPrint, AddressOf BeginPrint
        AddHandler MyPrintDocument.EndPrint, AddressOf EndPrint
        AddHandler MyPrintDocument.QueryPageSettings, AddressOf QueryPageSettings
        MyAttachedSystem = OwnerSystem
        Initalized = True
        Return MyPrintDocument
    End Function
    Protected MustOverride Sub PrintPage(ByVal s As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)
    Protected MustOverride Sub BeginPrint(ByVal s As Object, ByVal e As Drawing.Printing.PrintEventArgs)
    Protected MustOverride Sub EndPrint(ByVal s As Object, ByVal e As Drawing.Printing.PrintEventArgs)
    Protected MustOverride Sub QueryPageSettings(ByVal s As Object, ByVal e As Drawing.Printing.QueryPageSettingsEventArgs)
    Public MustOverride ReadOnly Property ShowSelected() As Boolean
    Public MustOverride ReadOnly Property ShowPages() As Boolean
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' When Initalize was never called there is no document or handler to release, so only
        ' finalization is suppressed.
        If Not Initalized Then
            GC.SuppressFinalize(Me)
            Return
        End If
        ' AddressOf on the same method of the same instance builds a delegate equal to the one
        ' added in Initalize, so each RemoveHandler detaches the matching handler.
        RemoveHandler MyPrintDocument.PrintPage, AddressOf PrintPage
        RemoveHandler MyPrintDocument.BeginPrint, AddressOf BeginPrint
        RemoveHandler MyPrintDocument.EndPrint, AddressOf EndPrint
        RemoveHandler MyPrintDocument.QueryPageSettings, AddressOf QueryPageSettings
        If Not (MyPrintDocument Is Nothing) Then MyPrintDocument.Dispose()
        MyPrintDocument = Nothing
        MyAttachedSystem = Nothing

        ' Clearing the flag lets Initalize be called again on this instance.
        Initalized = False
        GC.SuppressFinalize(Me)
    End Sub

End Class

Public Class BasicInputPrinter
    Inherits InputPrinter

    Protected MyReader As IO.StringReader
    Protected MyFont As Font
    Protected LineBuffer As String
    Public Sub New()

    End Sub
    Protected Overrides Sub BeginPrint(ByVal s As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        Dim writer As New StringBuilder
        writer.Remove(0, writer.Length)
        writer.Append("System Name: " & MyAttachedSystem.Name & Environment.NewLine)
        writer.Append("System Type: " & MyAttachedSystem.FriendlyName & Environment.NewLine)
        writer.Append(Environment.NewLine)

        ' With no elements the text is just the two header lines and a blank line.
        If (MyAttachedSystem.Elements.Values.Count > 0) Then
            Dim cur_element As FSAGUIElement
            For Each cur_element In MyAttachedSystem.Elements.Values()
                writer.Append(Environment.NewLine)
                writer.Append("Element Name: " & cur_element.Name & Environment.NewLine)
                writer.Append("Element Type: " & cur_element.FriendlyName & Environment.NewLine)
                writer.Append("Element Color:" & cur_element.Color.ToString() & Environment.NewLine)
            Next
        End If
        MyReader = New IO.StringReader(writer.ToString)
        MyFont = New Font("Courier New", 12)
        ' Primes the lookahead so PrintPage always holds the next unprinted line. Nothing means
        ' the text is exhausted, which ends the job.
        LineBuffer = MyReader.ReadLine
    End Sub

    ''' <summary>
    ''' Releases the reader and font created in BeginPrint, so PrintPage can run only between these
    ''' two events.
    ''' </summary>
    Protected Overloads Overrides Sub EndPrint(ByVal s As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        MyReader.Close()
        MyFont.Dispose()
    End Sub

    Protected Overrides Sub PrintPage(ByVal s As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Lines per page are the margin height divided by the font's line height, rounded down.
        ' For example, a 900-unit margin with an 18.5-unit line gives 48.6, so 48 lines fit.
        Dim lines As Integer = Math.Floor(e.MarginBounds.Height / MyFont.GetHeight(e.Graphics))
        Dim count As Integer = 0
        ' Each line is drawn one line height below the previous one, starting at the top margin.
        While LineBuffer IsNot Nothing And count < lines
            e.Graphics.DrawString(LineBuffer, MyFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top + (MyFont.GetHeight(e.Graphics) * count))
            count += 1
            LineBuffer = MyReader.ReadLine
        End While
        ' A line still buffered after the page is full makes the printer ask for another page, and
        ' that line becomes the first line of the next page.
        If LineBuffer Is Nothing Then
            e.HasMorePages = False
        Else
            e.HasMorePages = True
        End If
    End Sub

    Protected Overrides Sub QueryPageSettings(ByVal s As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs)

    End Sub

    Public Overrides ReadOnly Property ShowPages() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property ShowSelected() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
