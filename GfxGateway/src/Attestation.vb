''' <summary>
''' Résultat de la génération d'une attestation (voir Tools.GenererAttB et ExportJob.Export).
''' </summary>
Public Enum AttestationResult
    NonRenseigne
    ContentLengthManquante
    Autre
    ModèleDocumentIntrouvable
    AucunScénarioTrouvé
    TypeActionInconnu
    RAS
End Enum

''' <summary>
''' Nombre de noeuds que couvre un article d'attestation.
''' </summary>
Friend Enum FieldKind
    AuPlusUnNode
    PlusieursNodes
    Tous
End Enum
