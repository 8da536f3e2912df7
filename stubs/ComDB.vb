' Stands in for the maker's ComDB assembly (the process-wide globals DBGlobal), which can't be
' had. Both fields are plain shared fields that the caller sets.

Namespace ComDB

    Public Class DBGlobal
        ''' <summary>The process-wide system master.</summary>
        Public Shared G_SY As ComSys.SY
        ''' <summary>The process-wide open connection.</summary>
        Public Shared G_DB As ComLib.DB.clsDB
    End Class

End Namespace
