' Runs a Windows Forms window that loads the PNML document named by the single command-line
' argument, wraps it in a PNMLDocumentToSimulate, and drives the run through Start, Stop, Reset
' and Quit buttons. The wrapper builds a PNMLGame with a timed task processor and passes the
' form's reflectSimulationStart, reflectSimulationHalt and stopCriterionMet to a PNMLSimulation as
' callbacks, with the form as the synchronizing object. Load errors are collected in a shared
' list; if any are present, they are shown and the form closes. Reporters attached to the game
' supply the case counts that the stop criterion compares with the user's limits.
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports PNML
Imports PNMLTokenGame
Imports PNMLUtilities
Imports YasFormsPlus
Imports YasFormsPlus.UserControls

Public Class MainForm

    ''' <summary>
    ''' Nothing until a document loads without error, and set back to Nothing when initialization
    ''' fails; the Start and Stop handlers assume it is set.
    ''' </summary>
    Private _doc2sim As PNMLDocumentToSimulate
    ''' <summary>
    ''' Kept so that Reset can reload the same file from scratch.
    ''' </summary>
    Private _fileName As String
    ''' <summary>
    ''' Created by monitorGameState and read by stopCriterionMet, so the criterion must not run
    ''' before monitoring starts.
    ''' </summary>
    Private _completedCasesReporter As PNMLNrCompletedCasesReporter
    Private _generatedCasesReporter As PNMLNrGeneratedCasesReporter
    ''' <summary>
    ''' Errors accumulate and are never cleared, so once one is logged, every later initialization
    ''' also closes the form.
    ''' </summary>
    Private _errors As StringCollection = New StringCollection

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.MainForm)
    End Sub

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
        Control.CheckForIllegalCrossThreadCalls = False
    End Sub

#Region " Private "

    ''' <summary>
    ''' Attaches the run reporter and both case counters to the current game; it does nothing if
    ''' loading failed.
    ''' </summary>
    Private Sub monitorGameState()
        If _doc2sim Is Nothing Then Return
        If _doc2sim.Game Is Nothing Then Return
        ucRunReporter.StartMonitoring(_doc2sim.Game)
        _completedCasesReporter = New PNMLNrCompletedCasesReporter(_doc2sim.Game, Nothing)
        _generatedCasesReporter = New PNMLNrGeneratedCasesReporter(_doc2sim.Game, Nothing)
    End Sub

    Private Sub logError(ByVal str As String)
        _errors.Add(str)
    End Sub

    Private Sub showErrorsIfAny()
        If _errors.Count = 0 Then Return
        Dim s(_errors.Count) As String
        _errors.CopyTo(s, 0)
        tbErrorMessage.Text = String.Join(vbCrLf, s)
    End Sub

    Private Sub reflectSimulationStart()
        btnStart.Enabled = False
        btnStart.Text = "Resume"
        btnStop.Enabled = True
        btnReset.Enabled = False
    End Sub

    Private Sub reflectSimulationHalt()
        ' Resuming is offered only while the run reporter can still report.
        btnStart.Enabled = ucRunReporter.CanReport
        btnStop.Enabled = False
        btnReset.Enabled = True
        btnStart.Text = "Resume"

        ucRunReporter.Report()
    End Sub

    Private Function stopCriterionMet() As Boolean
        ' Stops when the next consumption would pass the time limit, e.g. limit 100 and next
        ' consumption at 100.5; equal values keep running.
        If ucMaxSimulationCounts.MaxTime.IsDefined AndAlso ucMaxSimulationCounts.MaxTime.Value < _doc2sim.Game.TaskProcessor.NextConsumptionTime() Then
            Return True
        End If
        ' Case limits use <=, so a limit of 10 stops once the 10th case is counted.
        If ucMaxSimulationCounts.MaxNrCasesGenerated.IsDefined AndAlso ucMaxSimulationCounts.MaxNrCasesGenerated.Value <= _generatedCasesReporter.Count Then
            Return True
        End If
        If ucMaxSimulationCounts.MaxNrCasesCompleted.IsDefined AndAlso ucMaxSimulationCounts.MaxNrCasesCompleted.Value <= _completedCasesReporter.Count Then
            Return True
        End If
        Return False
    End Function

    Private Sub initializeSimulationFromFilenameArgument(ByVal fileName As String)
        Dim doc As PNML.PNMLDocument = cPnmlImporter.Open(fileName, False, True)
        If doc Is Nothing Then
            logError("The document could not be read ...")
        Else
            Try
                ' The form's own methods become the simulation's start, halt and stop-test
                ' callbacks.
                _doc2sim = New PNMLDocumentToSimulate(doc, AddressOf reflectSimulationStart, AddressOf reflectSimulationHalt, AddressOf stopCriterionMet, Me)
            Catch ex As Exception
                logError("Error (bug) setting up the simulation: " & ex.Message)
                MessageBox.Show(_errors(_errors.Count - 1), gbInitializationError.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        ' Any error logged so far, including from earlier attempts, aborts setup.
        If _errors.Count > 0 Then
            showErrorsIfAny()
            _doc2sim = Nothing
            Me.Close()
        Else
            monitorGameState()
            ' reflectSimulationHalt sets up the idle button state; then this first run is
            ' relabelled Start and Reset is disabled because nothing has run yet.
            reflectSimulationHalt()
            btnReset.Enabled = False
            btnStart.Text = "Start"
        End If
    End Sub

    Private Sub mainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gbInitializationError.Visible = False
        Dim fileName As String = ""
        Try
            Dim args() As String = Environment.GetCommandLineArgs()
            ' Only exactly one argument after the program path is taken as the file name;
            ' otherwise the empty name goes to the importer.
            If args.Length = 2 Then
                fileName = args(1)
            End If
        Catch ex As Exception
        End Try
        _fileName = fileName
        initializeSimulationFromFilenameArgument(fileName)
    End Sub

    Private Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStart.Click
        _doc2sim.Start()
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStop.Click
        _doc2sim.Halt()
    End Sub

    Private Sub btnQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnQuit.Click
        Me.Close()
    End Sub

    Private Sub MainForm_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Halts a running simulation when the window goes away.
        If _doc2sim IsNot Nothing Then _doc2sim.Halt()
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Builds a new game and simulation from the file; Reset is enabled only after a halt.
        initializeSimulationFromFilenameArgument(_fileName)
    End Sub


#End Region

End Class

''' <summary>  
''' take a PNML document, and run it as a simulation.  
''' </summary>  
Public Class PNMLDocumentToSimulate

#Region "Private"

    Private _simulation As PNMLTokenGame.PNMLSimulation
    Private _game As PNMLTokenGame.PNMLGame
    Private _bpmn2pnmlTranslator As BPMN2PNML.Translator

#End Region

#Region "Public"

    Public Sub New(ByVal doc As PNML.PNMLDocument, _
                   ByVal onStarted As ObserverDelegate, _
                   ByVal onHalted As ObserverDelegate, _
                   ByVal stopCriterionMet As Predicate, _
                   ByVal caller As System.ComponentModel.ISynchronizeInvoke)
        If doc Is Nothing Then Return
        ' The timed task processor starts from the document's stored transition marking.
        _game = New PNMLTokenGame.PNMLGame(doc, New PNMLTokenGame.PNMLTimedTaskProcessor(doc.GameState.TransitionMarking))
        _game.ConsumptionIsFifo = True
        _simulation = New PNMLTokenGame.PNMLSimulation(_game, _
            onStarted, onHalted, stopCriterionMet, caller)
    End Sub

    ''' <summary>  
    ''' Gets the game, or Nothing if it was not set up  
    ''' </summary>  
    Public ReadOnly Property Game() As PNMLTokenGame.PNMLGame
        Get
            Return _game
        End Get
    End Property

    Public Sub Start()
        ' Forwards to the simulation, which fails if the constructor got no document.
        _simulation.StartIfPossible()
    End Sub

    Public Sub Halt()
        _simulation.HaltIfRunning()
    End Sub


#End Region

End Class

Public Delegate Sub StringProcessor(ByVal str As String)
