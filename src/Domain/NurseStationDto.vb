Namespace Cylaza.Mediware.CAS.Domain

    Public Class NurseStationDto
        ''' <summary>
        ''' Filled by GetNurseParam from the outlet's ou_blockbillafterverify column.
        ''' </summary>
        Public Property BlockBillAfterverify As Boolean
    End Class

End Namespace
