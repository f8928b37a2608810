' Record and unit codes the screens name through the PcLinkCommon and PcLinkLibrary imports; the
' values are the ones PublicFunction stores (DB_MPType, UnitType, MeterSlotType).
Namespace Global.PcLinkCommon
    Public Class BLMResult
        Public Enum PParasTypeEnum
            BP = 1
        End Enum
        Public Enum PMeterSlotTypeEnum
            ActiveUser = 3
        End Enum
        Public Enum PBloodType_BP
            SBP = 9
            DBP = 10
            HR = 11
        End Enum
        Public Enum PUnitEnum
            mmHg = 32
        End Enum
    End Class
End Namespace

Namespace Global.PcLinkLibrary
    Public Enum Unit_Of_Thermo
        Cel = 128
    End Enum
    Public Enum Unit_Of_Height
        cm = 512
    End Enum
    Public Enum Unit_Of_Weight
        kg = 2048
    End Enum
End Namespace
