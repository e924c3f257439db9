' Stand-in for the framework's sequence creator (WELNONOFRW.FRW.TTSeqCreator); the OMs only construct it.
Namespace WELNONOFRW.FRW.TTSeqCreator
    Public Class DAComCon_SeqCreator
    End Class
End Namespace
