''' <summary>
''' The result bits of a checked file as showValidationResult reads them. Each member has the value
''' of the EnumModule.XMLFile驗證結果 member with the same meaning, so it can be tested against
''' XMLFile.xMLFile驗證結果 directly.
''' </summary>
<Flags()>
Public Enum ResultEnum
    DTD格式錯誤 = 1
    資料驗證錯誤 = 2
    驗簽失敗 = 4
    憑證過期 = 8
    憑證有誤 = 16
    沒有文件類型 = 32
    檔案雜湊錯誤 = 64
    檔案遺失 = 128
    檔案不符合規定格式 = 256
    輸入錯誤 = 512
    文件非XML = 1024
    文件非數位封裝檔XML = 2048
    檔案解密錯誤 = 8192
    檔問編碼錯誤 = 16384
    DI錯誤 = 65536
End Enum

''' <summary>
''' Whether a package checked as valid: 有效 is the value of a result with no error bit set.
''' </summary>
Public Enum xMLFile驗證結果類別
    有效 = 0
End Enum

''' <summary>
''' What Util.是否檔案路徑太長 returns for a path of acceptable length.
''' </summary>
Public Enum ERRORTYPE
    NONE = 0
End Enum
