Imports System.ComponentModel
Imports System.Threading
Imports PNML
Imports PNMLUtilities

Namespace Global.PNMLTokenGame

    ''' <summary>Keeps the transition marking.</summary>
    Public Class PNMLTimedTaskProcessor

        Private _transitionMarking As Dictionary(Of PNMLTransition, Double)

        Public Sub New(ByVal transitionMarking As Dictionary(Of PNMLTransition, Double))
            _transitionMarking = transitionMarking
        End Sub

        ''' <summary>The earliest time in the marking; PositiveInfinity when it is empty.</summary>
        Public Function NextConsumptionTime() As Double
            Return If(_transitionMarking.Count = 0, Double.PositiveInfinity, _transitionMarking.Values.Min())
        End Function

        ''' <summary>The transition with the earliest time.</summary>
        Public Function NextTask() As PNMLTransition
            Return _transitionMarking.OrderBy(Function(entry) entry.Value).First().Key
        End Function

        ''' <summary>
        ''' Takes a disabled transition off the marking, and puts an enabled one that is not on it
        ''' there at time.
        ''' </summary>
        Public Sub Update(ByVal task As PNMLTransition, ByVal enabled As Boolean, ByVal time As Double)
            If Not enabled Then
                _transitionMarking.Remove(task)
            ElseIf Not _transitionMarking.ContainsKey(task) Then
                _transitionMarking(task) = time
            End If
        End Sub

    End Class

    ''' <summary>The timed token game on a PNML document.</summary>
    Public Class PNMLGame

        ''' <summary>Raised at each firing, with the case start that the new tokens carry.</summary>
        Public Event Fired(ByVal transition As PNMLTransition, ByVal caseStart As Double)

        ''' <summary>True: a firing takes the oldest tokens first; False: the newest first.</summary>
        Public Property ConsumptionIsFifo As Boolean
        Public ReadOnly Property Document As PNMLDocument
        Public ReadOnly Property TaskProcessor As PNMLTimedTaskProcessor

        Public Sub New(ByVal doc As PNMLDocument, ByVal taskProcessor As PNMLTimedTaskProcessor)
            Document = doc
            Me.TaskProcessor = taskProcessor
            updateTasks()
        End Sub

        ''' <summary>Moves the clock to the next consumption time and fires the transition due.</summary>
        Public Sub ConsumeNext()
            Dim state As GameState = Document.GameState
            Dim transition As PNMLTransition = TaskProcessor.NextTask()
            state.Clock = state.TransitionMarking(transition)
            Dim caseStart As Double = state.Clock
            For i As Integer = 0 To transition.Inputs.Count - 1
                Dim tokens As List(Of Double) = state.PlaceMarking(transition.Inputs(i).Key)
                For n As Integer = 1 To transition.Inputs(i).Value
                    Dim index As Integer = If(ConsumptionIsFifo, 0, tokens.Count - 1)
                    If i = 0 AndAlso n = 1 Then caseStart = tokens(index)
                    tokens.RemoveAt(index)
                Next
            Next
            For Each arc As KeyValuePair(Of String, Integer) In transition.Outputs
                state.PlaceMarking(arc.Key).AddRange(Enumerable.Repeat(caseStart, arc.Value))
            Next
            TaskProcessor.Update(transition, False, 0)
            updateTasks()
            RaiseEvent Fired(transition, caseStart)
        End Sub

        Private Sub updateTasks()
            Dim state As GameState = Document.GameState
            For Each transition As PNMLTransition In Document.Transitions
                TaskProcessor.Update(transition, transition.Inputs.All(Function(arc) state.PlaceMarking(arc.Key).Count >= arc.Value), state.Clock + transition.Delay)
            Next
        End Sub

    End Class

    ''' <summary>Runs a game on a background thread; the callbacks go through caller.Invoke.</summary>
    Public Class PNMLSimulation

        Private _game As PNMLGame
        Private _onStarted As ObserverDelegate
        Private _onHalted As ObserverDelegate
        Private _stopCriterionMet As Predicate
        Private _caller As ISynchronizeInvoke
        Private _running As Boolean
        Private _haltAsked As Boolean

        Public Sub New(ByVal game As PNMLGame, ByVal onStarted As ObserverDelegate, ByVal onHalted As ObserverDelegate, _
                       ByVal stopCriterionMet As Predicate, ByVal caller As ISynchronizeInvoke)
            _game = game
            _onStarted = onStarted
            _onHalted = onHalted
            _stopCriterionMet = stopCriterionMet
            _caller = caller
        End Sub

        Public Sub StartIfPossible()
            If _running Then Return
            _running = True
            _haltAsked = False
            Dim thread As New Thread(AddressOf run)
            thread.IsBackground = True
            thread.Start()
        End Sub

        ''' <summary>Asks a running game to halt; does not wait for it.</summary>
        Public Sub HaltIfRunning()
            If _running Then _haltAsked = True
        End Sub

        Private Sub run()
            Try
                _caller.Invoke(_onStarted, Nothing)
                Do While Not _haltAsked AndAlso Not CBool(_caller.Invoke(_stopCriterionMet, Nothing)) _
                        AndAlso _game.TaskProcessor.NextConsumptionTime() < Double.PositiveInfinity
                    _game.ConsumeNext()
                Loop
                _running = False
                _caller.Invoke(_onHalted, Nothing)
            Catch ex As InvalidOperationException
                ' The window closed during the run, so nothing is left to tell.
            End Try
        End Sub

    End Class

    ''' <summary>Counts a game's cases; calls onChange, where set, after each.</summary>
    Public MustInherit Class PNMLCasesReporter

        Private WithEvents _game As PNMLGame
        Private _onChange As ObserverDelegate
        Private _count As Integer

        Protected Sub New(ByVal game As PNMLGame, ByVal onChange As ObserverDelegate)
            _game = game
            _onChange = onChange
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _count
            End Get
        End Property

        Protected MustOverride Function isCase(ByVal transition As PNMLTransition, ByVal caseStart As Double) As Boolean

        Private Sub game_Fired(ByVal transition As PNMLTransition, ByVal caseStart As Double) Handles _game.Fired
            If Not isCase(transition, caseStart) Then Return
            _count += 1
            If _onChange IsNot Nothing Then _onChange()
        End Sub

    End Class

    ''' <summary>Counts the firings of transitions without input arcs.</summary>
    Public Class PNMLNrGeneratedCasesReporter
        Inherits PNMLCasesReporter

        Public Sub New(ByVal game As PNMLGame, ByVal onChange As ObserverDelegate)
            MyBase.New(game, onChange)
        End Sub

        Protected Overrides Function isCase(ByVal transition As PNMLTransition, ByVal caseStart As Double) As Boolean
            Return transition.Inputs.Count = 0
        End Function

    End Class

    ''' <summary>Counts the firings of transitions without output arcs, and their throughput times.</summary>
    Public Class PNMLNrCompletedCasesReporter
        Inherits PNMLCasesReporter

        Private _state As GameState
        Private _totalThroughputTime As Double

        Public Sub New(ByVal game As PNMLGame, ByVal onChange As ObserverDelegate)
            MyBase.New(game, onChange)
            _state = game.Document.GameState
        End Sub

        Public ReadOnly Property AverageThroughputTime As Double
            Get
                Return _totalThroughputTime / Count
            End Get
        End Property

        Protected Overrides Function isCase(ByVal transition As PNMLTransition, ByVal caseStart As Double) As Boolean
            If transition.Outputs.Count > 0 Then Return False
            _totalThroughputTime += _state.Clock - caseStart
            Return True
        End Function

    End Class

End Namespace
