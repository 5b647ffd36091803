' Stand-in for Autodesk Inventor's API: the enumerations the add-in uses. Where DESIGN.md gives
' Inventor's values they are used; the others only need to differ.

Public Enum DocumentTypeEnum
    kPartDocumentObject = 12290
    kAssemblyDocumentObject = 12291
    kDrawingDocumentObject = 12292
End Enum

Public Enum ObjectTypeEnum
    kAngleConstraintObject = 100665088
    kInsertConstraintObject = 100665344
    kMateConstraintObject = 100665856
    kFlushConstraintObject = 100666368
    kTangentConstraintObject = 100667392
End Enum

Public Enum AngleConstraintSolutionTypeEnum
    kDirectedSolution = 78593
End Enum

Public Enum BOMStructureEnum
    kNormalBOMStructure = 1
    kInseparableBOMStructure
    kPhantomBOMStructure
    kPurchasedBOMStructure
    kReferenceBOMStructure
End Enum

Public Enum IOMechanismEnum
    kFileBrowseIOMechanism = 1
End Enum

Public Enum CommandTypesEnum
    kNonShapeEditCmdType = 1
End Enum
