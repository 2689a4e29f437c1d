' Holds the program's NumLock and ten-key settings plus a licence expiry, loaded from a fixed XML
' config file read as Shift-JIS and shared as one lazily created instance. The first access to
' Instance runs ReadSettingFile, which deserializes the file into the shared field, records
' whether reading failed, and falls back to a default object, so Instance never returns Nothing.
' The Can methods combine the licence check with the stored settings to decide whether NumLock
' fixing, NumLock change notices or ten-key period replacement may run. Dispose clears the shared
' instance, so the next Instance access reads the file again.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

<XmlRootAttribute("ePapInputControl")>
Public Class EPapInputControlData
    Implements IDisposable
#Region "double supported"

    ''' <summary>
    ''' Shared, so it reflects only the latest file read; it is True both when the file is missing
    ''' and when reading throws.
    ''' </summary>
    Private Shared m_HasReadError As Boolean = False

#End Region

#Region "enum"

    ''' <summary>
    ''' NumLockの設定状態を表す定数
    ''' </summary>
    Public Enum NumLockSettingStates
        ''' <summary>
        ''' NumLock固定もNumLock変更通知も行わない
        ''' </summary>
        Windows
        ''' <summary>
        ''' NumLockを固定する
        ''' </summary>
        Fix
        ''' <summary>
        ''' NumLock変更通知処理を行う
        ''' </summary>
        Notice
    End Enum

    ''' <summary>
    ''' NumLock変更通知処理を行うときの条件を表す定数
    ''' </summary>
    Public Enum NumLockNoticeEventTypes
        ''' <summary>
        ''' 未定義値
        ''' </summary>
        NotSetting
        ''' <summary>
        ''' NumLockが第一ライトONになったときのみ
        ''' </summary>
        ChangedOn
        ''' <summary>
        ''' NumLockが第一ラストOFFになったときのみ
        ''' </summary>
        ChangedOff
        ''' <summary>
        ''' NumLockの切り替わり時
        ''' </summary>
        Both
    End Enum

    ''' <summary>
    ''' NumLock固定設定時の状態指定
    ''' </summary>
    Public Enum NumLockFixTypes
        ''' <summary>
        ''' 未定義
        ''' </summary>
        NotSetting
        ''' <summary>
        ''' 常にONに設定
        ''' </summary>
        AlwaysOn
        ''' <summary>
        ''' 常にOFFに設定
        ''' </summary>
        AlwaysOff
    End Enum

    ''' <summary>
    ''' テンキーのピリオドに対する倍率
    ''' </summary>
    Public Enum TenKeyPeriodReplaceTypes
        ''' <summary>
        ''' 未定義
        ''' </summary>
        NotSetting
        ''' <summary>
        ''' 100倍
        ''' </summary>
        Hundredfold = 100
        ''' <summary>
        ''' 1000倍
        ''' </summary>
        Thousandfold = 1000
    End Enum


#End Region

#Region "const"
    Public Shared ReadOnly ConfigFilePath As String = "C:\JalnorexSoftware\Setting\ePapInputControl.config"

#End Region

#Region "readonly field"

#End Region

#Region "shared field"
    ''' <summary>
    ''' Singleton cache: Nothing until the first Instance access and again after Dispose.
    ''' </summary>
    Private Shared m_instance As EPapInputControlData

#End Region

#Region "field"
    ''' <summary>
    ''' ePapから送られて来た使用期限
    ''' </summary>
    Private m_licenceExpirationDate As DateTime = DateTime.MinValue

    ''' <summary>
    ''' NumLock設定
    ''' </summary>
    Private m_numLockSettingState As NumLockSettingStates = NumLockSettingStates.Windows

    ''' <summary>
    ''' NumLock固定設定時の状態
    ''' </summary>
    Private m_numLockFixType As NumLockFixTypes = NumLockFixTypes.NotSetting

    ''' <summary>
    ''' NumLock変更通知条件
    ''' </summary>
    Private m_numLockNoticeEventType As NumLockNoticeEventTypes = NumLockNoticeEventTypes.NotSetting

    ''' <summary>
    ''' テンキーのピリオドを指定倍数で置き換えるか？
    ''' </summary>
    Private m_isUseNumLockReplace As Boolean

#End Region

#Region "property"
    ''' <summary>
    ''' XmlSerializer reads and writes public read/write properties like this one as child elements
    ''' of the ePapInputControl root; an element missing from the file leaves the field's initial
    ''' value.
    ''' </summary>
    Public Property LicenceExpirationDate As DateTime
        Get
            Return m_licenceExpirationDate
        End Get
        Set(value As DateTime)
            m_licenceExpirationDate = value
        End Set
    End Property

    Public Property NumLockSettingState As NumLockSettingStates
        Get
            Return m_numLockSettingState
        End Get
        Set(value As NumLockSettingStates)
            m_numLockSettingState = value
        End Set
    End Property

    Public Property NumLockFixType As NumLockFixTypes
        Get
            Return m_numLockFixType
        End Get
        Set(value As NumLockFixTypes)
            m_numLockFixType = value
        End Set
    End Property

    Public Property NumLockNoticeEventType As NumLockNoticeEventTypes
        Get
            Return m_numLockNoticeEventType
        End Get
        Set(value As NumLockNoticeEventTypes)
            m_numLockNoticeEventType = value
        End Set
    End Property

    Public Property IsUseNumLockReplace As Boolean
        Get
            Return m_isUseNumLockReplace
        End Get
        Set(value As Boolean)
            m_isUseNumLockReplace = value
        End Set
    End Property


    ''' <summary>
    ''' フィールド値を元に、ライセンス有り無しを返す
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property HasLicence As Boolean
        Get
            ' Today has no time part, so the licence still holds on the expiry day itself; with
            ' the default DateTime.MinValue the test is always False, so an absent expiry means no
            ' licence.
            Return Date.Today() <= LicenceExpirationDate
        End Get
    End Property

    ''' <summary>
    ''' シングルトンパターン展開。クラスインスタンス取得（Getter）
    ''' </summary>
    ''' <value>クラスインスタンス</value>
    ''' <remarks></remarks>
    <XmlIgnoreAttribute()>
    Public Shared ReadOnly Property Instance() As EPapInputControlData
        Get
            Return GetInstance()
        End Get
    End Property

    ''' <summary>
    ''' 設定ファイル読み込み時にエラーが発生したかを返す
    ''' </summary>
    <XmlIgnore()>
    Public Shared ReadOnly Property HasReadError As Boolean
        Get
            Return m_HasReadError
        End Get
    End Property
#End Region

#Region "constructor"
    ''' <summary>
    ''' <see cref="EPapInputControlData"/>インスタンスを生成する
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "shared Sub, Function"
    ''' <summary>
    ''' シングルトンパターン。<see cref="EPapInputControlData"/>インスタンスを返す
    ''' </summary>
    Private Shared Function GetInstance() As EPapInputControlData
        If m_instance Is Nothing Then
            ' ReadSettingFile stores the new object in m_instance as well as returning it, so
            ' later calls take the cached branch.
            Return ReadSettingFile()
        End If

        Return m_instance
    End Function

    ''' <summary>
    ''' 設定データファイル <see cref="EPapInputControlData.ConfigFilePath"/> を読み込む。
    ''' <para>読み込みに失敗した場合、<see cref="EPapInputControlData"/> の新しいインスタンスを返す</para>
    ''' </summary>
    ''' <returns><see cref="EPapInputControlData"/> のインスタンス</returns>
    Private Shared Function ReadSettingFile() As EPapInputControlData
        Try
            If File.Exists(ConfigFilePath) = True Then
                Dim ser As XmlSerializer
                Try
                    ser = New XmlSerializer(GetType(EPapInputControlData))
                    ' The reader decodes the file's bytes as Shift-JIS before the serializer sees
                    ' any text.
                    Using sr As StreamReader = New StreamReader(ConfigFilePath, Encoding.GetEncoding("SHIFT-JIS"))
                        ' An invalid file throws here, and the outer Catch handles it.
                        m_instance = DirectCast(ser.Deserialize(sr), EPapInputControlData)
                        sr.Close()
                    End Using
                Finally
                    ser = Nothing
                End Try
                m_HasReadError = False
            Else
                ' A missing file is flagged as an error but, unlike an exception, is not written
                ' to the event log.
                m_HasReadError = True
            End If

        Catch ex As Exception
            m_HasReadError = True
            ' Logs the full exception text through the application's event-log helper.
            My.Application.WriteErrorEvent(String.Format("ReadSettingFile --- {0}", ex.ToString))
        Finally
            ' Runs on every path, so a missing file or a thrown exception leaves a default
            ' instance: setting Windows, NotSetting types and an expiry of DateTime.MinValue,
            ' hence no licence.
            If m_instance Is Nothing Then
                m_instance = New EPapInputControlData
            End If
        End Try
        Return m_instance

    End Function

#End Region

#Region "sub, function"
    ''' <summary>
    ''' NumLock設定通知ができる条件を満たすか？
    ''' </summary>
    ''' <returns>NumLock設定通知を行う場合に True</returns>
    ''' <remarks></remarks>
    Public Function CanUseNumLockNotice() As Boolean
        ' Example: with a valid licence, setting Notice and type Both, the result is True; the
        ' same values with setting Fix give False, because the notice type is checked only under
        ' Notice.
        Dim bResult As Boolean = False

        'True にできるには、
        '1. ライセンス有りである必要がある
        '2. NumLock設定状態は通知でないといけない
        '3. 通知条件が
        '3-1. 未定義でない
        '3-2. ON, OFFどちらかが定義されている

        'ライセンス有無
        If HasLicence = True Then
            If NumLockSettingState = NumLockSettingStates.Notice Then

                ' Any of ChangedOn, ChangedOff or Both allows notices; a value outside the enum
                ' matches no branch and leaves False.
                If NumLockNoticeEventType = NumLockNoticeEventTypes.ChangedOn Then
                    bResult = True
                ElseIf NumLockNoticeEventType = NumLockNoticeEventTypes.ChangedOff Then
                    bResult = True
                ElseIf NumLockNoticeEventType = NumLockNoticeEventTypes.Both Then
                    bResult = True
                ElseIf NumLockNoticeEventType = NumLockNoticeEventTypes.NotSetting Then
                    bResult = False
                End If
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' NumLock固定処理ができる条件を満たすか？
    ''' </summary>
    ''' <returns>NumLock固定処理を行える場合に True</returns>
    ''' <remarks></remarks>
    Public Function CanNumLockFix() As Boolean
        ' Same shape as CanUseNumLockNotice: licence, then the Fix setting, then AlwaysOn or
        ' AlwaysOff; NotSetting or an undefined value leaves False.
        Dim bResult As Boolean = False

        'True にできるには、
        '1. ライセンス有りである必要がある
        '2. NumLock設定状態は固定でないといけない
        '3. 固定内容は
        '3-1. 未定義でない
        '3-2. ON, OFFどちらかが定義されている

        'ライセンス有無
        If HasLicence = True Then
            'NumLock設定状態（固定かどうか）
            If NumLockSettingState = NumLockSettingStates.Fix Then
                'NumLock固定内容
                If NumLockFixType = NumLockFixTypes.AlwaysOn Then
                    bResult = True
                ElseIf NumLockFixType = NumLockFixTypes.AlwaysOff Then
                    bResult = True
                ElseIf NumLockFixType = NumLockFixTypes.NotSetting Then
                    bResult = False
                End If
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Needs only a licence and the IsUseNumLockReplace flag; the NumLock setting state plays no
    ''' part here.
    ''' </summary>
    Public Function CanUseNumLockReplace() As Boolean
        Dim bResult As Boolean = False

        If HasLicence = False Then
            bResult = False
        Else
            If IsUseNumLockReplace = True Then
                bResult = True
            Else
                bResult = False
            End If
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Clears only the shared cache, not this object's fields, so existing references keep their
    ''' values while the next Instance access reads the file into a new object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_instance = Nothing
    End Sub
#End Region

End Class
