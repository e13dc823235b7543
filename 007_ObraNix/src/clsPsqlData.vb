''' <summary>
''' Shared DataSet and DataTable pairs, one pair per query result, that any part of the program can
''' read or replace; all start as Nothing except vglbelegteTischeDT, an Integer starting at 0, and
''' the pairs match the ByRef DataSet and DataTable parameters of clsSQLConnection.CreateDataSet.
''' </summary>
Public Class clsPsqlData

    Public Shared dsButtonsAuslesen As DataSet
    Public Shared dtButtonsAuslesen As DataTable

    Public Shared dsRaumAuslesen As DataSet
    Public Shared dtRaumAuslesen As DataTable

    Public Shared TischzusammenDS As DataSet
    Public Shared TischzusammenDT As DataTable

    Public Shared LabelDS As DataSet
    Public Shared LabelDT As DataTable

    Public Shared bmpDS As DataSet
    Public Shared bmpDT As DataTable

    Public Shared belegteTischeDS As DataSet
    Public Shared belegteTischeDT As DataTable
    Public Shared vglbelegteTischeDT As Integer

    Public Shared belegteTischeTeilDS As DataSet
    Public Shared belegteTischeTeilDT As DataTable

    Public Shared TischevernachlaessigtDS As DataSet
    Public Shared TischevernachlaessigtDT As DataTable

    Public Shared eingecheckteZimmerDS As DataSet
    Public Shared eingecheckteZimmerDT As DataTable

    Public Shared StammgaesteDS As DataSet
    Public Shared StammgaesteDT As DataTable

    Public Shared UebungskellnerDS As DataSet
    Public Shared UebungskellnerDT As DataTable

    Public Shared ZimmerzuordnungDS As DataSet
    Public Shared ZimmerzuordnungDT As DataTable


End Class
