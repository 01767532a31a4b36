' Wraps an RFID reader as a control that keeps device info, the last tag serial and data, and scan
' parameters in fields, and reports results through events. A caller starts a read or a write with
' actionReadDataContinue or actionWriteDataContinue. Each one stores its parameters, sets onScan
' and actionType, and enables timerReadContinue. On each tick, doRFIDReadScanTimer makes one read
' or write attempt. It stops the timers on success, or gives up after timerOnScanRepeatMax
' attempts and raises a read or written event with empty results. While onScan is True no new scan
' can start, and resetOnScan clears it. The remaining functions convert between bytes, hex strings
' and printable text.
Imports System.Threading
Partial Public Class CtrlBelrorelRFID

    'Le programme de conception Windows Form requiert cet appel.
    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le programme de conception Windows Form.
        InitializeComponent()

        'Ajoutez une initialisation quelconque après l'appel InitializeComponent()
        nmBlocks = 8
        timerCallback = New TimerCallback(AddressOf Me.OnTimer)
        connected = False
        onTrasnsponderRead = False
        onTrasnsponderWritten = False
        onTrasnsponderResponds = False
        hardwareError = False
        errorString = String.Empty
        belrorelConfig_AntiCollision = True
        belrorelConfig_SingleShot = True
        belrorelConfig_TransmissionPower = -1
        belrorelConfig_TriggerMode = -1
        ' ConvertDataToAscii groups dataRead by this size, so it must stay positive and no larger
        ' than the dataRead length.
        actualBlockSize = 4

    End Sub

    'variables de unité RFID
    Public lblScannerType As String
    Public lblScannerSerial As String
    Public lblHardVersion As String
    Public lblFirmVersion As String
    Public txtData As String
    Public CanRead As Boolean
    Public CanWrite As Boolean
    Public txtTagSerial As String
    'private
    Private actualBlockSize As Integer
    Private connected As Boolean
    Private onTrasnsponderRead As Boolean
    Private onTrasnsponderWritten As Boolean
    Private onTrasnsponderResponds As Boolean
    Private hardwareError As Boolean
    Private errorString As String
    ''' <summary>
    ''' Declared with upper bound 8, so it holds nine bytes; the give-up path zeroes only indexes 0
    ''' to 7.
    ''' </summary>
    Private dataRead(8) As Byte
    Public tagSerial(8) As Byte
    Public isDataNull As Boolean
    Public belrorelConfig_AntiCollision As Boolean
    Public belrorelConfig_SingleShot As Boolean
    Public belrorelConfig_TransmissionPower As Integer
    Public belrorelConfig_TriggerMode As Integer
    Dim isClosing As Boolean
    Dim timerNotConn As Threading.Timer = Nothing
    Dim timerCallback As TimerCallback
    'evènements
    Public Event onBelrorelTransponderRead(ByVal Serial() As Byte, ByVal dataRead() As Byte)
    Public Event onBelrorelConnection(ByVal state As String)
    Public Event onBelrorelHardwareError(ByVal errID As Integer)
    Public Event onBelrorelTransponderResponds(ByVal completedWork As Integer)
    Public Event onBelrorelTransponderWritten(ByVal completedWork As Integer)
    Public Event onBelrorelError(ByVal messageErreur As String)
    Public Event onRFIDReconnect()

    'methodes
    Public Function BytesToHexa(ByVal d() As Byte) As String
        Dim txt As String = ""
        For i As Integer = 0 To d.Length - 1
            txt = txt & Hex(d(i))
        Next
        Return txt
    End Function

    Public Sub Connect()
        connected = True

    End Sub
    Public nmStart, nmBlocks As Integer
    Public Sub Reset()
        connected = True
    End Sub
    Dim onScan As Boolean = False
    Public Sub resetOnScan()
        onScan = False
    End Sub
    ''' <summary>
    ''' Walks dataRead in blocks of actualBlockSize and prepends each byte, so every block comes out
    ''' reversed: bytes 65,66,67,68 give "DCBA". With nine bytes and size 4, 9 \ 4 = 2 blocks, so
    ''' index 8 is never read. Bytes of 31 or less become spaces. isDataNull stays True only if
    ''' every examined byte is zero.
    ''' </summary>
    Public Sub ConvertDataToAscii()
        Dim txt As String
        txt = ""

        isDataNull = True
        For i As Integer = 0 To dataRead.Length \ actualBlockSize - 1 'lectures belrorel en blocs de 4 bytes

            Dim strBloc As String = ""
            For j As Integer = 0 To actualBlockSize - 1
                If dataRead(actualBlockSize * i + j) > 0 Then
                    isDataNull = False
                End If
                If dataRead(actualBlockSize * i + j) > 31 Then
                    strBloc = Chr(dataRead(actualBlockSize * i + j)) & strBloc
                Else
                    strBloc = " " & strBloc
                End If


            Next
            txt = txt & strBloc
        Next
        txtData = txt
    End Sub


    ''' <summary>
    ''' Unlike the parameterless overload, it keeps the byte order and uses no blocks; bytes of 31
    ''' or less still become spaces.
    ''' </summary>
    Public Function ConvertDataToAscii(ByVal strBytes() As Byte) As String
        Dim ret As String
        ret = ""

        For j As Integer = 0 To strBytes.Length - 1
            If strBytes(j) > 31 Then
                ret = ret & Chr(strBytes(j))
            Else
                ret = ret & " "
            End If


        Next

        Return ret
    End Function

    Public Sub UpdateDeviceInfo()
        lblScannerSerial = "0"
        lblScannerType = "0"
        lblHardVersion = "0"
        lblFirmVersion = "0"

    End Sub
    Public Sub disconnect()
        connected = False
    End Sub
    ''' <summary>
    ''' If a scan is already running, only onScan is set again; the new position and length are
    ''' ignored and the running scan keeps its own.
    ''' </summary>
    Public Sub actionReadDataContinue(Optional ByVal startPosition As Integer = 0, Optional ByVal nbCaracteres As Integer = 4)
        If Not onScan Then
            timerOnScanRepeat = 0
            onScan = True
            readStartPosition = startPosition
            readNbCaracteres = nbCaracteres
            ' clearTransponder and actionType are set before the timer is enabled, so the first
            ' tick already sees a read request.
            clearTransponder()
            actionType = 0
            Me.timerReadContinue.Enabled = True
            TimerResetScan.Enabled = True
        Else
            onScan = True
        End If

    End Sub
    Public readStartPosition As Integer = 0
    Public readNbCaracteres As Integer = 4
    Public writeTxtData As String = ""
    Public writeStartPosition As Integer = 0
    Public writeNbCaracteres As Integer = 0
    Public writeBytesData() As Byte
    ''' <summary>
    ''' Shrinks writeBytesData to one element, and doRFIDReadScanTimer takes the text path whenever
    ''' writeTxtData is not empty. Returns False without changing anything if a scan is running, and
    ''' returns False if enabling the timers throws.
    ''' </summary>
    Public Function actionWriteDataContinue(ByVal txtData As String, Optional ByVal startPosition As Integer = 0, Optional ByVal nbCaracteres As Integer = 16, Optional ByVal resetTransponders As Boolean = True) As Boolean
        If Not onScan Then
            Try
                timerOnScanRepeat = 0
                writeTxtData = txtData
                writeStartPosition = startPosition
                writeNbCaracteres = nbCaracteres
                ReDim writeBytesData(0)
                If resetTransponders Then clearTransponder()
                actionType = 1
                Me.timerReadContinue.Enabled = True
                onScan = True
                TimerResetScan.Enabled = True

                Return True

            Catch ex As Exception
                Return False
            End Try

        Else
            Return False
        End If

    End Function
    Public Function actionWriteDataContinue(ByVal bytesData() As Byte, Optional ByVal startPosition As Integer = 0, Optional ByVal nbCaracteres As Integer = 16, Optional ByVal resetTransponders As Boolean = True) As Boolean
        If Not onScan Then
            timerOnScanRepeat = 0
            onScan = True
            ' Emptying writeTxtData is what sends doRFIDReadScanTimer down the byte-array path.
            writeTxtData = ""
            writeStartPosition = startPosition
            writeNbCaracteres = nbCaracteres
            writeBytesData = bytesData
            If resetTransponders Then clearTransponder()
            actionType = 1
            Me.timerReadContinue.Enabled = True
            TimerResetScan.Enabled = True

            Return True

        Else
            Return False
        End If

    End Function
    Public Function actionReadData(Optional ByVal startPosition As Integer = 0, Optional ByVal nbCaracteres As Integer = 4) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Reads the string two hex digits at a time: "4142" gives the char codes 65 and 66. Any
    ''' exception, such as a non-hex pair or a pair reaching past the end, makes it return an empty
    ''' string. isDataNull ends True only when every decoded code is zero.
    ''' </summary>
    Public Function Data_Hex_Asc(ByVal source As String) As String
        Dim l As String = ""
        isDataNull = True
        Try
            ' source.Length / 2 is a Double, so for an odd length the loop bound is rounded when
            ' converted to Integer.
            For i As Integer = 0 To (source.Length / 2 - 1)
                Dim c As Integer = Convert.ToInt32(source.Substring(i * 2, 2), 16)
                If c <> 0 Then
                    isDataNull = False
                End If
                l = l & Convert.ToChar(c)
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return l

    End Function
    ''' <summary>
    ''' Each character's code goes through Hex without padding, so code 10 gives "A" rather than
    ''' "0A".
    ''' </summary>
    Public Function Data_Asc_Hex(ByVal source As String) As String
        Dim m As String
        m = ""
        For j As Integer = 0 To source.Length - 1
            m = m & Hex(Asc(source.Substring(j, 1)))
        Next
        Return m
    End Function
    Public Function actionWriteData(ByVal txtData As String, Optional ByVal startPosition As Integer = 0, Optional ByVal nbCaracteres As Integer = 16) As Boolean
        Return False
    End Function
    Public Function actionWriteData(ByVal bytesData() As Byte, Optional ByVal startPosition As Integer = 0, Optional ByVal nbCaracteres As Integer = 16) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Raises the written event with 1 without touching any tag or scan state; the function's own
    ''' return value is left at its default of False.
    ''' </summary>
    Public Function RFID_WriteSimulation() As Boolean
        RaiseEvent onBelrorelTransponderWritten(1)
    End Function
    Private Sub OnTimer(ByVal state As Object)


    End Sub

    Public Function clearTransponder() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Counts attempts in the current scan. Each start resets it to 0, and each failed attempt adds
    ''' one until timerOnScanRepeatMax (50) is reached.
    ''' </summary>
    Private timerOnScanRepeat As Integer = 0
    Private timerOnScanRepeatMax As Integer = 50
    ''' <summary>
    ''' 0 selects the read path and 1 the write path in doRFIDReadScanTimer.
    ''' </summary>
    Private actionType As Integer = 0
    ''' <summary>
    ''' Setting the counter to its maximum also makes any further pass take the give-up branch, but
    ''' clearing onScan already blocks further attempts.
    ''' </summary>
    Private Sub stopRFIDReadScanTimer()
        onScan = False
        Me.timerReadContinue.Enabled = False
        Me.TimerResetScan.Enabled = False
        timerOnScanRepeat = timerOnScanRepeatMax
    End Sub
    ''' <summary>
    ''' Makes one attempt per call. It returns True when the attempt succeeds and False when it
    ''' fails or gives up. When onScan is False it does nothing.
    ''' </summary>
    Private Function doRFIDReadScanTimer() As Boolean
        If onScan Then
            If actionType = 1 Then
                If timerOnScanRepeat < timerOnScanRepeatMax Then
                    If writeTxtData <> "" Then
                        If actionWriteData(writeTxtData, writeStartPosition, writeNbCaracteres) Then
                            stopRFIDReadScanTimer()
                            Return True
                        Else
                            timerOnScanRepeat = timerOnScanRepeat + 1
                            Return False
                        End If
                    Else
                        If actionWriteData(writeBytesData, writeStartPosition, writeNbCaracteres) Then
                            stopRFIDReadScanTimer()
                            Return True
                        Else
                            timerOnScanRepeat = timerOnScanRepeat + 1
                            Return False
                        End If
                    End If
                Else
                    ' After 50 failed write attempts, the write parameters are cleared and
                    ' completedWork 0 tells listeners that nothing was written.
                    stopRFIDReadScanTimer()
                    writeTxtData = ""
                    writeStartPosition = 0
                    writeNbCaracteres = 0
                    ReDim writeBytesData(0)
                    RaiseEvent onBelrorelTransponderWritten(0)
                    Return False
                End If
            Else
                If timerOnScanRepeat < timerOnScanRepeatMax Then
                    If actionReadData(readStartPosition, readNbCaracteres) Then
                        ' Performs the same stop steps as stopRFIDReadScanTimer, written out in
                        ' place.
                        onScan = False
                        Me.timerReadContinue.Enabled = False
                        TimerResetScan.Enabled = False
                        timerOnScanRepeat = timerOnScanRepeatMax
                        Return True
                    Else
                        timerOnScanRepeat = timerOnScanRepeat + 1
                        Return False
                    End If
                Else
                    ' After 50 failed read attempts, the read parameters go back to the same
                    ' defaults as actionReadDataContinue's optional arguments. The event receives
                    ' the nine-element arrays with their first eight bytes zeroed, and isDataNull
                    ' is True.
                    stopRFIDReadScanTimer()
                    readStartPosition = 0
                    readNbCaracteres = 4
                    For i As Integer = 0 To 7
                        tagSerial(i) = 0
                        dataRead(i) = 0
                    Next
                    isDataNull = True
                    RaiseEvent onBelrorelTransponderRead(tagSerial, dataRead)
                    Return False
                End If

            End If
        End If
        ' Nothing becomes False for a Boolean, which is the result when no scan is active.
        Return Nothing
    End Function

    Private Sub timerReadContinue_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerReadContinue.Tick
        doRFIDReadScanTimer()
    End Sub
    Public Sub Event_SendReconnect()

    End Sub
    Public Sub RFID_onReconnect()
        ' Because the tick handler calls this, the reconnect timer turns itself off after its
        ' first tick.
        TimerReconnect.Enabled = False

    End Sub

    Private Sub TimerResetScan_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerResetScan.Tick
    End Sub
    ''' <summary>
    ''' Raises the read event directly with fixed four-byte serial and data arrays, bypassing the
    ''' scan timers and the onScan guard.
    ''' </summary>
    Public Sub raiseReadEvent()
        Dim serial(3) As Byte
        Dim daRead(3) As Byte
        serial(0) = 84 '0x54
        serial(1) = 69 '0x45
        serial(2) = 83 '0x53
        serial(3) = 84 '0x54
        daRead(0) = 84 '0x54
        daRead(1) = 69 '0x45
        daRead(2) = 83 '0x53
        daRead(3) = 84 '0x54
        RaiseEvent onBelrorelTransponderRead(serial, daRead)
    End Sub

    Private Sub TimerReconnect_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerReconnect.Tick
        RFID_onReconnect()
    End Sub
End Class
