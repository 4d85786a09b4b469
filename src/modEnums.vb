''' <summary>
''' Named values the modules share: add-in bits of a client record, footnote bits of the status
''' window, folder indexes into sProgDirs and the messages the listener window answers.
''' </summary>
Public Enum eAddIns
    STbasicMask = 1
    ScoutBCS = 1024
End Enum

Public Enum eATDfootnotes
    ARM9expiration = 1
    Dictionaryexpired = 2
    ARM9expired = 4
End Enum

''' <summary>What CalcCustExpirationDate returns for an expired customisation.</summary>
Public Enum eMaintEnd
    Expired = -1
End Enum

Public Enum eMsgIdx
    NoOCRforMEK = 3
End Enum

Public Enum eFolders
    ARMDef = 1
End Enum

Public Enum DirID
    TalnovioDataMgt = 17
End Enum

Public Enum ProgDirID
    ARM = 1
End Enum

Namespace Native.Win32
    Public Enum CustomMsg
        SH_BECOME_DONT_START_MESSAGE = 1032
        SH_BECOME_MAGIC_LONG = 3521
    End Enum
End Namespace
