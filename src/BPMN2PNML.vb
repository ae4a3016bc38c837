Namespace Global.BPMN2PNML

    ''' <summary>Empty: PNMLDocumentToSimulate holds one but uses no member.</summary>
    Public Class Translator
    End Class

End Namespace
