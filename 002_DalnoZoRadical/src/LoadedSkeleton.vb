' Loads a skeleton as a flat list of joints in chunk order, each naming its parent by index. Every
' joint has a rest matrix and a current matrix, and the skeleton turns both into absolute matrices
' by walking each joint's parent chain. Callers that pose joints change Joint.Matrix and then call
' SetAbsoluteMatrices.
Imports Microsoft.DirectX

Namespace DalnoZo.Radical
Partial Public Class Pure3DControl
    Public Class LoadedSkeleton
        Inherits LoadedNamedChunk

        ' object fields
        Public RootJoint As Joint
        ''' <summary>
        ''' A joint's position in this list is the index that ParentJoint and props' joint numbers
        ''' refer to.
        ''' </summary>
        Public Joints As New List(Of Joint)

        ' object subs
        Public Sub SetAbsoluteRestMatrices()
            For Each Joint As Joint In Joints
                Joint.SetAbsoluteRestMatrix()
            Next
        End Sub

        Public Sub SetAbsoluteMatrices()
            For Each Joint As Joint In Joints
                Joint.SetAbsoluteMatrix()
            Next
        End Sub

        ' object functions
        Public Function TryGetJoint(ByVal Name As String) As Joint
            For Each Joint As Joint In Joints
                If Joint.Name = Name Then Return Joint
            Next
            Return Nothing
        End Function

        ' object subs
        Public Sub New(ByVal LoadedFile As LoadedFile, ByVal Parent As LoadedChunk, ByVal SkeletonChunk As P3D.SkeletonChunk)
            MyBase.New(LoadedFile, Parent, SkeletonChunk.Name)
            RootJoint = Nothing
            For Each SkeletonJointChunk As P3D.SkeletonJointChunk In SkeletonChunk.GetChildrenOfType(Of P3D.SkeletonJointChunk)(P3D.Chunk.Identifier.SkeletonJoint, Nothing)
                Dim NewJoint As New Joint(Me, SkeletonJointChunk)
                ' A joint that names itself as parent is the root, and Joints.Count is its index
                ' before it is added. If several joints do this, the last one is kept; if none
                ' does, RootJoint stays Nothing.
                If NewJoint.ParentJoint = Joints.Count Then
                    RootJoint = NewJoint
                End If
                Joints.Add(NewJoint)
            Next
            SetAbsoluteRestMatrices()
            ' Matrix starts equal to RestMatrix, so right after loading both absolute matrices are
            ' the same.
            SetAbsoluteMatrices()
        End Sub

        Public Class Joint
            Inherits LoadedNamedChunk

            ' object fields
            Public RestMatrix, Matrix, AbsoluteRestMatrix, AbsoluteMatrix As Matrix
            Public ParentJoint As UInteger

            ' object subs
            Public Sub SetAbsoluteRestMatrix()
                Dim Skeleton As LoadedSkeleton = Parent
                Dim ThisJointIndex As UInteger = Skeleton.Joints.IndexOf(Me)
                AbsoluteRestMatrix = Matrix.Identity
                Do
                    Dim ThisJoint As Joint = Skeleton.Joints(ThisJointIndex)
                    ' The joint's matrix is multiplied first and then each ancestor's. For joint 2
                    ' with parent 1, whose parent is the root 0, the result is R2 * R1 * R0.
                    AbsoluteRestMatrix *= ThisJoint.RestMatrix
                    ' The walk stops at the self-parented root, so every parent chain must reach
                    ' one.
                    If ThisJointIndex = ThisJoint.ParentJoint Then Exit Do
                    ThisJointIndex = ThisJoint.ParentJoint
                Loop
            End Sub

            Public Sub SetAbsoluteMatrix()
                Dim Skeleton As LoadedSkeleton = Parent
                Dim ThisJointIndex As UInteger = Skeleton.Joints.IndexOf(Me)
                AbsoluteMatrix = Matrix.Identity
                Do
                    Dim ThisJoint As Joint = Skeleton.Joints(ThisJointIndex)
                    AbsoluteMatrix *= ThisJoint.Matrix
                    If ThisJointIndex = ThisJoint.ParentJoint Then Exit Do
                    ThisJointIndex = ThisJoint.ParentJoint
                Loop
            End Sub

            ' object subs
            Public Sub New(ByVal Skeleton As LoadedSkeleton, ByVal SkeletonJointChunk As P3D.SkeletonJointChunk)
                MyBase.New(Skeleton.LoadedFile, Skeleton, SkeletonJointChunk.Name)
                RestMatrix = SkeletonJointChunk.RestPose
                Matrix = RestMatrix
                ParentJoint = SkeletonJointChunk.Parent
            End Sub

        End Class

    End Class
End Class
End Namespace
