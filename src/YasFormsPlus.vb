Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports PNML
Imports PNMLTokenGame

Namespace Global.YasFormsPlus

    ''' <summary>
    ''' A component that reads PNML files and returns Nothing on failure, so callers test the result
    ''' instead of catching exceptions.
    ''' </summary>
    Public Class PNMLImporter
        Inherits Component

        Public Sub New(ByVal container As IContainer)
            ' Adding itself to the container means the component is disposed along with the
            ' container.
            container.Add(Me)
        End Sub

        ''' <summary>
        ''' Reads the file, which the user picks first when askForFileName is True. Returns Nothing
        ''' when it cannot be read, after showing why when showErrors is True.
        ''' </summary>
        Public Function Open(ByVal fileName As String, ByVal askForFileName As Boolean, ByVal showErrors As Boolean) As PNMLDocument
            ' The dialog opens on the given file name; cancelling returns Nothing before any read
            ' is tried.
            If askForFileName Then
                Using dialog As New OpenFileDialog
                    dialog.FileName = fileName
                    dialog.Filter = "PNML files (*.pnml)|*.pnml|All files (*.*)|*.*"
                    If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
                    fileName = dialog.FileName
                End Using
            End If
            ' Every exception is caught, so a missing file, text that is not XML, a file without a
            ' net, an arc between two places and a bad number all give Nothing;
            ' TheImporterReturnsNothingForAFileItCannotRead checks each of these.
            Try
                Return PNMLDocument.Load(fileName)
            Catch ex As Exception
                If showErrors Then MessageBox.Show("Cannot read '" & fileName & "': " & ex.Message, "PNML", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End Function

    End Class

End Namespace

Namespace Global.YasFormsPlus.UserControls

    Public Class NumberField
        Inherits TextBox

        ''' <summary>True when the text is a number.</summary>
        Public ReadOnly Property IsDefined As Boolean
            Get
                ' Parsing uses the invariant culture, so "2.5" is defined, while "2,5" and an
                ' empty box are not; check this before reading Value.
                Return Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing)
            End Get
        End Property

        Public ReadOnly Property Value As Double
            Get
                ' Throws when the text is not a number, so read it only when IsDefined is True.
                Return Double.Parse(Text, CultureInfo.InvariantCulture)
            End Get
        End Property

    End Class

    Public Class MaxSimulationCounts
        Inherits UserControl

        ''' <summary>
        ''' The fields are exposed read-only, so the form and the tests reach each field's Text
        ''' without replacing the field.
        ''' </summary>
        Public ReadOnly Property MaxTime As New NumberField
        Public ReadOnly Property MaxNrCasesGenerated As New NumberField
        Public ReadOnly Property MaxNrCasesCompleted As New NumberField

        Public Sub New()
            addField("Max time", MaxTime, 0)
            addField("Max cases generated", MaxNrCasesGenerated, 1)
            addField("Max cases completed", MaxNrCasesCompleted, 2)
        End Sub

        ''' <summary>
        ''' Each row is 48 pixels high, with the field 18 pixels below its label; row 2, for
        ''' example, puts the label at y 96 and the field at y 114.
        ''' </summary>
        Private Sub addField(ByVal caption As String, ByVal field As NumberField, ByVal row As Integer)
            Controls.Add(New Label With {.Text = caption, .Location = New Point(0, row * 48), .Size = New Size(144, 16)})
            field.Location = New Point(0, row * 48 + 18)
            field.Width = 144
            Controls.Add(field)
        End Sub

    End Class

    Public Class RunReporter
        Inherits UserControl

        ''' <summary>
        ''' The box is added first in the constructor, so it is Controls(0), which the tests read as
        ''' the report.
        ''' </summary>
        Private _text As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
        Private _game As PNMLGame
        Private _generatedCasesReporter As PNMLNrGeneratedCasesReporter
        Private _completedCasesReporter As PNMLNrCompletedCasesReporter

        Public Sub New()
            Controls.Add(_text)
        End Sub

        ''' <summary>
        ''' The reporters count firings through the game's Fired event, so only firings after this
        ''' call are counted; they get no onChange, so the text changes only when Report is called.
        ''' </summary>
        Public Sub StartMonitoring(ByVal game As PNMLGame)
            _game = game
            _generatedCasesReporter = New PNMLNrGeneratedCasesReporter(game, Nothing)
            _completedCasesReporter = New PNMLNrCompletedCasesReporter(game, Nothing)
        End Sub

        ''' <summary>True once a game is monitored.</summary>
        Public ReadOnly Property CanReport As Boolean
            Get
                ' Report dereferences _game, so callers check this first.
                Return _game IsNot Nothing
            End Get
        End Property

        Public Sub Report()
            Dim state As GameState = _game.Document.GameState
            Dim lines As New List(Of String) From {"Time: " & state.Clock, "Cases generated: " & _generatedCasesReporter.Count, "Cases completed: " & _completedCasesReporter.Count}
            ' The average is shown only after a case has completed, because AverageThroughputTime
            ' divides the total by Count and gives NaN when Count is zero.
            If _completedCasesReporter.Count > 0 Then lines.Add("Average throughput time: " & _completedCasesReporter.AverageThroughputTime)
            lines.Add("Tokens:")
            ' Places are listed in PlaceNames order, which is file order; Load fills PlaceMarking
            ' with the same ids, so every lookup finds a list.
            For Each place As KeyValuePair(Of String, String) In _game.Document.PlaceNames
                lines.Add("  " & place.Value & ": " & state.PlaceMarking(place.Key).Count)
            Next
            ' Lines are joined with CRLF, the separator the tests split on.
            _text.Text = String.Join(vbCrLf, lines)
        End Sub

    End Class

End Namespace
