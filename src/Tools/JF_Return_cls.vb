Option Compare Text

Namespace VALSALOR.Tools
'''<summary>
'''my own copy class of  my own Error Classes
'''that makes it possible to:
'''return the resultvalues for each of the errors
'''improvements to double results
''' </summary>
<Serializable()> _
Public Class JF_Return_cls

    ''' <summary>
    ''' Not serialized; after deserialization this field is Nothing until a stopwatch is assigned.
    ''' </summary>
    <NonSerialized()> _
    Private DurationStopWatch_lp As New JF_Stopwatch_cls("")

    Public Sub New()
        ResetToDefaultValues()
    End Sub
    Public Sub New(ByVal ReturnBolDefault As Boolean)
        ResetToDefaultValues()
        ReturnBol = ReturnBolDefault
        ResultBol = ReturnBolDefault
    End Sub
    ''' <summary>
    ''' Does not run ResetToDefaultValues, so every member not set here keeps its type default, e.g.
    ''' strings stay Nothing.
    ''' </summary>
    Public Sub New(ByVal ReturnBolDefault As Boolean, ByVal ErrUpDefault As Boolean)
        ReturnBol = ReturnBolDefault
        ResultBol = ReturnBolDefault
        ErrUp = ErrUpDefault
    End Sub

    ''' <summary>
    ''' Funktion kopiert den gesamten Returnwert-Klasseninhalt in eine neue Instanz
    ''' </summary>
    ''' <returns></returns>
    Public Function Copy() As JF_Return_cls
        Dim NeueKopie_lo As New JF_Return_cls
        With NeueKopie_lo
            ' ErrMsg is assigned before ErrUp on purpose: a non-empty ErrMsg forces ErrUp to True
            ' in its setter, and the following ErrUp assignment then restores the source's own
            ' flag.
            .ErrMsg = ErrMsg
            .ErrMsg_enum = ErrMsg_enum
            .ErrUp = ErrUp
            ' Same order for Ex and ExUp: a non-Nothing Ex raises ExUp in its setter, and the
            ' later ExUp assignment copies the real flag. The exception object itself is shared,
            ' not duplicated.
            .Ex = Ex
            .ExitMsg = ExitMsg
            .ExMsg = ExMsg
            .ExUp = ExUp
            .ResultCode = ResultCode
            .ResultCodeAsString = ResultCodeAsString
            .ResultBol = ResultBol
            .ResultMsg = ResultMsg ' eventueller Zusatz Text
            .ReturnBol = ReturnBol
            .ResultHasWarning = ResultHasWarning
            ' The row is shared with the source, not duplicated.
            .ReturnDataRow = ReturnDataRow
            If Not ReturnDataSet Is Nothing Then
                '2.0.7   18.03.2011
                .ReturnDataSet = ReturnDataSet.Copy
            Else
                .ReturnDataSet = Nothing
            End If
            If Not ReturnDataTable Is Nothing Then
                '2.0.7   18.03.2011
                .ReturnDataTable = ReturnDataTable.Copy
            Else
                .ReturnDataTable = Nothing
            End If

            .ReturnLong = ReturnLong
            .ReturnProcessId = ReturnProcessId
            .ReturnString = ReturnString
            '2.1056  28.01.2012
            .DurationStopWatch = DurationStopWatch
        End With
        Return NeueKopie_lo
    End Function

    '''<summary>
    ''' reset Result values to OK values
    '''</summary>
    ''' stellt die Retunwerte auf OK Initial Werte
    '''<remarks></remarks>
    Public Sub ResetResultValuesToOk()

        ' Assigning Nothing to Ex leaves ExUp as it was, so ExUp must be reset explicitly
        ' afterwards.
        Ex = Nothing
        ExUp = False
        ExMsg = ""

        ErrMsg_enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0001_NotSpec
        ' ErrUp is reset before ErrMsg; assigning an empty ErrMsg does not set it back to True.
        ErrUp = False
        ErrMsg = ""

        ResultCode = 0
        ResultCodeAsString = ""
        ResultBol = True
        ResultHasWarning = False ' globale flag ob evtl. wichtige warnung da ist !

    End Sub

    '''<summary>
    ''' reset all Returnvalues and all Resultvalues to initial level
    '''</summary>
    ''' stellt die Retunwerte und Resultwerte auf initial Werte
    '''<remarks>
    ''' achtung Msg, Ex, werden auf Nothing / Leer gestellt!
    ''' </remarks>
    Public Sub ResetToDefaultValues()
        ' ReturnDataSet, ReturnProcessId, ExitMsg and the stopwatch object are left untouched
        ' here; the stopwatch is only stopped.
        ResetResultValuesToOk()

        ReturnString = ""
        ReturnDataTable = Nothing
        ReturnDataRow = Nothing
        ' After a reset ReturnBol is False even though ResultBol is True.
        ReturnBol = False ' false generell für Retunwerte = Nothing / Not def
        ReturnLong = 0
        ResultMsgClear()

        DurationStopWatch.Stop()

    End Sub

    Public Sub ResultMsgClear()
        ResultMsg = ""
    End Sub

    '2.1056  28.01.2012
    '   post the duration of any operation and display it in addition after the evaluation
    Public Property DurationStopWatch() As JF_Stopwatch_cls
        Get
            Return DurationStopWatch_lp
        End Get
        Set(ByVal value As JF_Stopwatch_cls)
            DurationStopWatch_lp = value
        End Set
    End Property

    '''<summary>resultCode may represent a number or everything else as a string
    ''' it may be used to return a result code (Number)</summary>
    ''' es kann ein Resultcode hinterlegt werden (0=kein Error)
    Public Property ResultCode As Integer

    '''<summary>
    ''' resultHasWarning
    ''' it may be used to return a result code or a result string
    ''' indicates even if there were Warnings
    ''' </summary>
    ''' <remarks>2.6 2015-06</remarks>
    Public Property ResultHasWarning As Boolean
    '''<summary>Resultcode represent a number or everything else as a string
    ''' it may be used to return a result code or a result string</summary>
    ''' es kann ein Resultcode hinterlegt werden (0=kein Error)
    Public Property ResultCodeAsString As String

    Private ResultMsgLast_lp As String = "" '1.036 wir speichern den letzte Ausgabe bedingungslos
    Private ResultMsgLastNotEmpty_lp As String = ""


    Public ReadOnly Property ResultMsgLast As String
        Get
            Return ResultMsgLast_lp
        End Get
    End Property
    Public ReadOnly Property ResultMsgLastNotEmpty As String
        Get
            Return ResultMsgLastNotEmpty_lp
        End Get
    End Property

    '''<summary>
    ''' ResultMsgText append to result msg text
    ''' prepare message text, automatical seperated by the given separator, does not check duplicate content
    ''' </summary>
    ''' <param name="MsgText_p">message to be appended</param>
    ''' <remarks>
    ''' 2.009 09.07.2011
    ''' </remarks>
    Public Sub ResultMsgAdd(ByVal MsgText_p As String, Optional ByVal AddSeperator_op As String = vbCrLf)
        ' ResultMsgLast takes every text, even an empty one; ResultMsgLastNotEmpty only takes text
        ' with non-blank content. MsgText_p must not be Nothing, as Trim is called on it.
        ResultMsgLast_lp = MsgText_p
        If MsgText_p.Trim <> "" Then
            ResultMsgLastNotEmpty_lp = MsgText_p
        End If
        ' A Nothing ResultMsg compares equal to "", so the first text goes in without a separator.
        ' Example: adding "A" then "B" gives "A" & vbCrLf & "B". An empty text still adds a
        ' separator once ResultMsg has content.
        If ResultMsg = "" Then
            ResultMsg = ResultMsg + MsgText_p
        Else
            ResultMsg = ResultMsg + AddSeperator_op + MsgText_p
        End If
        Return
    End Sub
    Public Sub ResultMsgAddToBegin(ByVal MsgText_p As String, Optional ByVal AddSeperator_op As String = vbCrLf)
        ' Same rules as ResultMsgAdd, but the new text goes in front: adding "A" then "B" gives
        ' "B" & vbCrLf & "A".
        ResultMsgLast_lp = MsgText_p
        If MsgText_p.Trim <> "" Then
            ResultMsgLastNotEmpty_lp = MsgText_p
        End If
        If ResultMsg = "" Then
            ResultMsg = MsgText_p
        Else
            ResultMsg = MsgText_p + AddSeperator_op + ResultMsg
        End If
        Return
    End Sub

    '2.1057,1.007  02.02.2012
    Public Property ResultMsg As String


    '''<summary>
    ''' evaluate returnvalues of ToString and and give back result text for a failure message
    ''' </summary>
    ''' returnvalues will be evaluated and we get a text, that will be feedback for a failure or an error
    ''' <returns>failuretext will be returned</returns>
    Public ReadOnly Property ResultMsgEvaluate As String
        Get
            Dim myErr As String = ""
            If ResultIsEverythingOk Then
                myErr = "OK"
            Else
                If ResultCode <> 0 Then
                    ' Only reached for a non-zero code; the "#" format would render 0 as an empty
                    ' string.
                    myErr = "ErrCode:[" & ResultCode.ToString("#") & "]"
                End If
                If ResultCodeAsString <> "" And ResultCodeAsString <> "0" Then
                    myErr = myErr & " ErrCodeStr:[" & ResultCodeAsString & "]"
                End If
                If ResultBol = False Then
                    myErr = myErr & " ErrResBolean:[" & ResultBol & "]"
                End If
                ' ErrUp replaces the code parts built so far instead of appending to them.
                If ErrUp = True Then
                    myErr = JF_ErrHandler_cls.MyAppl_ErrToStr(ErrMsg_enum, ErrMsg)
                End If
                ' ExUp replaces the text once more, so exception text wins over error text and
                ' codes.
                If ExUp = True Then
                    myErr = JF_ErrHandler_cls.MyAppl_ExToStr(ErrMsg_enum, Ex, ExMsg)
                End If
                ' Only reached when the last handler text came back empty, as every other failure
                ' path above leaves text.
                If myErr = "" Then
                    myErr = String.Format("Err: {0}", "-9999 !undefined Err:2.1057!")
                End If
                myErr = myErr.Trim
            End If
            '2.1056  28.01.2012
            If DurationStopWatch.Name <> "" Then
                myErr = myErr & String.Format(" duration:[{0}]", DurationStopWatch.TimeUsed_str)
            End If
            ' ResultMsg is appended in both the OK and the failure case, e.g. "OK Msg:[done]".
            If ResultMsg <> "" Then
                'nur ergänzende Meldungen hintenan
                myErr = myErr & " Msg:[" & ResultMsg & "]"
            End If
            ResultMsgEvaluate = myErr
        End Get
    End Property

    Public ReadOnly Property ResultIsEverythingOk As Boolean
        Get
            ' Option Compare Text makes these string comparisons case-insensitive, and a Nothing
            ' ResultCodeAsString counts as "". ResultBol False alone makes the result not OK, even
            ' without ErrUp or ExUp.
            Return (ResultBol And ErrUp = False And ExUp = False And ResultCode = 0 And (ResultCodeAsString = "" Or ResultCodeAsString = "0"))
        End Get
    End Property


    Private ResultBol_lp As Boolean
    '''<summary>value represents false is most cases an error but sometimes only a result</summary>
    ''' hier nur wahr oder falsch, wenn falsch bleibt im Normalfall ErrUP auch true
    ''' aber Ausnahme eine Benutzerabfrage könnte mit Nein beantwortet werden und ist dann der
    ''' Bolvalue ResultOK nicht true aber kein Fehlerfall!
    Public Property ResultBol As Boolean
        Get
            Return ResultBol_lp
        End Get
        Set(ByVal value As Boolean)
            ResultBol_lp = value
        End Set
    End Property

    Private Ex_lp As Exception
    ''' <summary>exception will be set if an exception ocurres, automatic set ExUp to true in setter</summary>
    Public Property Ex As Exception
        Get
            Return Ex_lp
        End Get
        Set(ByVal value As Exception)
            ' Assigning Nothing does not clear ExUp; only a non-Nothing exception raises it.
            If Not value Is Nothing Then ExUp = True
            Ex_lp = value
        End Set
    End Property

    Private ExUp_lp As Boolean
    '''<summary>if return value is true an exception ocurre and the exception .exception is filled with a system exception</summary>
    ''' ist True wenn Ex aufgetreten und in Ex die SysEx gespeichert
    Public Property ExUp As Boolean
        Get
            Return ExUp_lp
        End Get
        Set(ByVal value As Boolean)
            ExUp_lp = value
        End Set
    End Property

    Private ExMsg_lp As String
    '''<summary>ExMsg is a custom exceptiontext or infotext, if there is no error (mus exist as resource)</summary>
    ''' custom benutzer Exceptiontext oder infotext, der zusätzlich geladen werden kann, es kann ein bestehender
    ''' Fehlertext aus dem Fehler-Server verwendet werden (enum)
    Public Property ExMsg As String
        Get
            Return ExMsg_lp
        End Get
        Set(ByVal value As String)
            ExMsg_lp = value
        End Set
    End Property

    Private ExitMsg_lp As String
    '''<summary>exitmsg will be displayed in a console app as last message before closing the console
    ''' can be used, too, for infotext in some realtime components</summary>
    ''' wird in einer ausführbaren Konsole als letzte Info vor dem Beenden angezeigt
    Public Property ExitMsg As String
        Get
            Return ExitMsg_lp
        End Get
        Set(ByVal value As String)
            ExitMsg_lp = value
        End Set
    End Property
    Public ReadOnly Property ExitMsgExist As Boolean
        Get
            ' Nothing compares equal to "" here, so an unset ExitMsg reports False.
            If ExitMsg = "" Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property


    Private ErrUp_lp As Boolean
    '''<summary>err up will be set to true automatically if there is an error, msg, nr is necessary
    ''' for real error: msg must be provided and err msg nr
    ''' You must set value true for errup if you set the errmsgtext direct</summary>
    ''' hier kennzeichnet Err-Up ob ein allgemeiner  Fehler aufgetreten ist, wenn dann MUSS der Fehlertext gefüllt werden
    ''' und die Fehlermeldungsnummer, es negiert nicht das Ergebnis oder den returnwert, kann beides oder auch eines nicht
    ''' stimmen, der Auslöser für ErrUP ist kein Anwendbarer Fehler und deren Verarbeitung
    ''' Err-UP kann durch den Error-Server automatisch auf true gesetzt werden, wenn anstelle der Exception
    ''' Infomeldungen erreicht werden, die zu einem echten Fehler aufgehoben werden
    Public Property ErrUp As Boolean
        Get
            Return ErrUp_lp
        End Get
        Set(ByVal value As Boolean)
            ErrUp_lp = value
        End Set
    End Property

    Private ErrorMsg_lp As String
    '''<summary>err msg text wil be filled automatically by enum type and other params in errserver,
    ''' real err text, only if real error err-up is true</summary>
    ''' hier der Errtext, der Fehler
    Public Property ErrMsg As String
        Get
            Return ErrorMsg_lp
        End Get
        Set(ByVal value As String)
            ErrorMsg_lp = value
            ' A non-empty text raises ErrUp; assigning "" leaves ErrUp as it was.
            If value <> "" Then ErrUp = True 'achtung
        End Set
    End Property


    Private ReturnString_lp As String
    '''<summary>
    ''' returnvalue as String: used to give back complete string values in case of no error
    ''' returnstring = nothing if value not filled
    '''</summary>
    Public Property ReturnString As String
        Get
            Return ReturnString_lp
        End Get
        Set(ByVal value As String)
            ReturnString_lp = value
        End Set
    End Property

    Private ReturnLong_lp As Long
    '''<summary>
    ''' returnvalue as Long: used to give back long values in case of no error
    ''' returnlong = Nothing if value not filled</summary>
    Public Property ReturnLong As Long
        Get
            Return ReturnLong_lp
        End Get
        Set(ByVal value As Long)
            ReturnLong_lp = value
        End Set
    End Property

    Private ReturnProcessId_lp As Long
    Public Property ReturnProcessId As Long
        Get
            Return ReturnProcessId_lp
        End Get
        Set(ByVal value As Long)
            ReturnProcessId_lp = value
        End Set
    End Property


    Private ReturnBol_lp As Boolean
    Public Property ReturnBol As Boolean
        Get
            Return ReturnBol_lp
        End Get
        Set(ByVal value As Boolean)
            ReturnBol_lp = value
        End Set
    End Property


    '''verwende ich kaum, nur zum Setzen eines Return Wertes oder Records 
    Private ReturnDataTable_lp As DataTable
    Public Property ReturnDataTable As DataTable
        Get
            Return ReturnDataTable_lp
        End Get
        Set(ByVal value As DataTable)
            ReturnDataTable_lp = value
        End Set
    End Property

    ''' <summary>
    ''' DataRow is not serializable; the row is left out and is Nothing after deserialization.
    ''' </summary>
    <NonSerialized()> _
    Private ReturnDataRow_lp As DataRow
    '''-------------------------------------------------------------------------------
    ''' <summary>
    ''' Die RückgabeDataRow
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    '''-------------------------------------------------------------------------------
    Public Property ReturnDataRow As DataRow
        Get
            Return ReturnDataRow_lp
        End Get
        Set(ByVal value As DataRow)
            ReturnDataRow_lp = value
        End Set
    End Property

    Private ReturnDataSet_lp As DataSet
    ''' <summary>
    ''' Dataset das von Funktionen (Verzeichnislesen etc.zurückgegeben wird
    ''' muss vom Aufrufer ausgewertet werden. Beispielsweise über .Tables(0)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReturnDataSet() As DataSet
        Get
            Return ReturnDataSet_lp
        End Get
        Set(ByVal value As DataSet)
            ReturnDataSet_lp = value
        End Set
    End Property

    ''' <summary>
    ''' Returnvalue NrErrMsg 
    ''' hinterlegter NrErrMsg zum Code anstatt oder neben additional Text
    ''' Eingabe eines JF_ErrHandler_cls.Appl_ErrMsg_Enum 
    ''' Wert kann Formuliert sein in jF_ErrHandler_cls.MyAppl_NrErrMsg oder Extern in Handler übergeben
    ''' Der umgekehrt Weg, dass es per Fehler von MyAppl_NrErrMsg oder extern gegebenen Wert kommt,
    ''' Przess ist nicht möglich, da das enum am anfang der Routine eingetragen werden muss.
    ''' Wird jedoch Fehler aufgerufen kann dann der Wert unterschieden werden.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private ReturnErrMsg_enum_lp As JF_ErrHandler_cls.Appl_ErrMsg_Enum
    Public Property ErrMsg_enum As JF_ErrHandler_cls.Appl_ErrMsg_Enum
        Get
            Return ReturnErrMsg_enum_lp
        End Get
        Set(ByVal value As JF_ErrHandler_cls.Appl_ErrMsg_Enum)
            ReturnErrMsg_enum_lp = value
        End Set
    End Property

    ''' <summary>
    ''' Declared Overloads, not Overrides: code holding the instance as Object gets Object.ToString,
    ''' not this text.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return ResultMsgEvaluate
    End Function

End Class
End Namespace
