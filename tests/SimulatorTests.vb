Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports PNML
Imports PNMLTokenGame
Imports Xunit
Imports YasperLite

Public Class SimulatorTests

    ''' <summary>
    ''' The path is relative to the test's working directory.
    ''' </summary>
    Private Const Office As String = "../../../../examples/office.pnml"
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Opens the file on a new MainForm as its Load does. The form is not shown, since Load would
    ''' read the test host's arguments; its handle serves the callbacks' Invoke.
    ''' </summary>
    Private Shared Function open(ByVal fileName As String) As MainForm
        Dim form As New MainForm
        ' Reading Handle creates the window handle without showing the form, so the run's Invoke
        ' calls have a target.
        Dim handle As IntPtr = form.Handle
        GetType(MainForm).GetField("_fileName", Flags).SetValue(form, fileName)
        GetType(MainForm).GetMethod("initializeSimulationFromFilenameArgument", Flags).Invoke(form, {fileName})
        Return form
    End Function

    ''' <summary>A field of the form; WithEvents fields are properties.</summary>
    Private Shared Function member(ByVal form As MainForm, ByVal name As String) As Object
        Dim p As PropertyInfo = GetType(MainForm).GetProperty(name, Flags)
        ' A property is preferred and the field is the fallback, so one helper reaches both kinds
        ' of member.
        Return If(p IsNot Nothing, p.GetValue(form), GetType(MainForm).GetField(name, Flags).GetValue(form))
    End Function

    Private Shared Function report(ByVal form As MainForm) As String
        ' Controls(0) is the reporter's read-only text box.
        Return member(form, "ucRunReporter").Controls(0).Text
    End Function

    ''' <summary>Clicks the button as a user does; PerformClick needs a shown form.</summary>
    Private Shared Sub click(ByVal form As MainForm, ByVal button As String)
        ' The protected OnClick is invoked through reflection because the form is never shown.
        GetType(Button).GetMethod("OnClick", Flags).Invoke(member(form, button), {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Clicks Start and pumps until the run halts or the form closes. A button given is clicked
    ''' 100 ms later, through the message queue that the run's callbacks keep busy.
    ''' </summary>
    Private Shared Sub run(ByVal form As MainForm, Optional ByVal clickDuringRun As String = Nothing)
        Dim start As Button = member(form, "btnStart")
        If clickDuringRun IsNot Nothing Then
            ' The delayed click is posted with BeginInvoke, so it runs on this thread inside the
            ' DoEvents loop below.
            ThreadPool.QueueUserWorkItem(Sub()
                                             Thread.Sleep(100)
                                             form.BeginInvoke(New Action(Sub() click(form, clickDuringRun)))
                                         End Sub)
        End If
        click(form, "btnStart")
        Dim timeout As DateTime = DateTime.Now.AddSeconds(20)
        ' AndAlso binds tighter than OrElse: the loop stops when the form is disposed, or when
        ' Start is enabled and reads "Resume", which the test takes as the halted state.
        Do Until form.IsDisposed OrElse start.Enabled AndAlso start.Text = "Resume"
            Assert.True(DateTime.Now < timeout, "timed out")
            ' Pumping is needed because the background run calls Invoke on this thread's form for
            ' each callback; without pumping, those calls would block and the run would never
            ' halt.
            Application.DoEvents()
        Loop
    End Sub

    <Fact>
    Public Sub OpeningANetShowsItAtTimeZero()
        Dim form As MainForm = open(Office)
        Assert.True(member(form, "btnStart").Enabled)
        Assert.False(member(form, "btnReset").Enabled)
        Assert.Equal(String.Join(vbCrLf, "Time: 0", "Cases generated: 0", "Cases completed: 0", "Tokens:", "  waiting: 0", "  clerk: 1", "  handled: 0"), report(form))
    End Sub

    <Theory>
    <InlineData("MaxNrCasesCompleted", "3", "Time: 11", "Cases generated: 5", "Cases completed: 3", "Average throughput time: 4")>
    <InlineData("MaxTime", "10", "Time: 10", "Cases generated: 5", "Cases completed: 2", "  waiting: 3")>
    <InlineData("MaxNrCasesGenerated", "2", "Time: 4", "Cases generated: 2", "Cases completed: 0", "  waiting: 2")>
    Public Sub ACapHaltsTheRun(ByVal cap As String, ByVal value As String, ByVal ParamArray expected() As String)
        Dim form As MainForm = open(Office)
        ' CallByName reads the named NumberField so that its Text can be set.
        CallByName(member(form, "ucMaxSimulationCounts"), cap, CallType.Get).Text = value
        run(form)
        ' Subset takes the report's lines as the superset, so each expected line must appear in
        ' the report, while other lines are ignored.
        Assert.Subset(New HashSet(Of String)(report(form).Split({vbCrLf}, StringSplitOptions.None)), New HashSet(Of String)(expected))
    End Sub

    <Fact>
    Public Sub StopHaltsAnUncappedRunAndResetStartsAfresh()
        Dim form As MainForm = open(Office)
        run(form, "btnStop")
        ' The clock must have moved past zero before the report is accepted.
        Assert.DoesNotContain("Time: 0" & vbCrLf, report(form))
        click(form, "btnReset")
        Assert.Equal("Start", member(form, "btnStart").Text)
        Assert.StartsWith("Time: 0" & vbCrLf, report(form))
    End Sub

    <Fact>
    Public Sub ExitDuringARunClosesTheFormAndEndsTheRun()
        Dim form As MainForm = open(Office)
        ' The state is taken before the run so that it can still be read after the form has been
        ' disposed.
        Dim state As GameState = member(form, "_doc2sim").Game.Document.GameState
        run(form, "btnQuit")
        Thread.Sleep(100)
        ' The clock is sampled 100 ms after the form closes and again 200 ms later; equal values
        ' show that the background loop has stopped firing.
        Dim clock As Double = state.Clock
        Thread.Sleep(200)
        Assert.True(form.IsDisposed)
        Assert.Equal(clock, state.Clock)
    End Sub

    <Fact>
    Public Sub ARunEndsByItselfWhenNoTransitionIsEnabled()
        ' t has no output arcs, so its one firing at time 0 completes a case; after that no
        ' transition is enabled, the next consumption time is PositiveInfinity and the run halts.
        Dim form As MainForm = open(write("<pnml><net><place id='p'><initialMarking><text>1</text></initialMarking></place><transition id='t'/><arc id='a' source='p' target='t'/></net></pnml>"))
        run(form)
        Assert.Contains("Cases completed: 1", report(form))
    End Sub

    ''' <summary>
    ''' g puts a new case into p each time unit; t takes two (weight 2) 2.5 after it is enabled,
    ''' the oldest or the newest first, and completes the case of the first one it took.
    ''' </summary>
    <Theory>
    <InlineData(True, 3.5, 3.0, 4.0)>
    <InlineData(False, 0.5, 1.0, 2.0)>
    Public Sub AFiringTakesTokensInConsumptionOrder(ByVal fifo As Boolean, ByVal throughputTime As Double, ByVal ParamArray left() As Double)
        Dim doc As PNMLDocument = PNMLDocument.Load(write("<pnml><net><page><place id='p'/><transition id='g'><delay><text>1</text></delay></transition><transition id='t'><delay><text>2.5</text></delay></transition></page><arc id='a1' source='g' target='p'/><arc id='a2' source='p' target='t'><inscription><text>2</text></inscription></arc></net></pnml>"))
        Dim game As New PNMLGame(doc, New PNMLTimedTaskProcessor(doc.GameState.TransitionMarking))
        game.ConsumptionIsFifo = fifo
        Dim completed As New PNMLNrCompletedCasesReporter(game, Nothing)
        Do While completed.Count = 0
            ' g fires at 1, 2, 3 and 4, and p then holds [1, 2, 3, 4]; t, enabled at 2 with delay
            ' 2.5, fires at 4.5. FIFO takes 1 and 2, giving throughput 4.5 − 1 = 3.5 and leaving
            ' [3, 4]; LIFO takes 4 and 3, giving 0.5 and leaving [1, 2].
            game.ConsumeNext()
        Loop
        Assert.Equal(throughputTime, completed.AverageThroughputTime)
        Assert.Equal(left, doc.GameState.PlaceMarking("p"))
    End Sub

    <Theory>
    <InlineData(Nothing)>
    <InlineData("not xml")>
    <InlineData("<pnml/>")>
    <InlineData("<pnml><net><place id='p'/><place id='q'/><arc id='a' source='p' target='q'/></net></pnml>")>
    <InlineData("<pnml><net><transition id='t'><delay><text>1,5</text></delay></transition></net></pnml>")>
    Public Sub TheImporterReturnsNothingForAFileItCannotRead(ByVal content As String)
        ' Nothing stands for a file that is never written, so the read fails.
        Dim fileName As String = If(content Is Nothing, "missing.pnml", write(content))
        Assert.Null(New YasFormsPlus.PNMLImporter(New ComponentModel.Container).Open(fileName, False, False))
    End Sub

    Private Shared Function write(ByVal content As String) As String
        ' GetTempFileName creates an empty .tmp file; Load does not depend on the extension.
        Dim fileName As String = Path.GetTempFileName()
        File.WriteAllText(fileName, content)
        Return fileName
    End Function

End Class
