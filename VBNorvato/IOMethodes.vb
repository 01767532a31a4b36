Imports System
Imports System.String
Imports System.IO


Public Class IOMethodes

    'fonctions visant à créer un repertoire
    Public Function DIR_Create(ByVal dirName As String) As Boolean
        'fonctions visant à créer un repertoire,
        'en entrée, dirName est le repertoire à créer,
        'et peut avoir deux configurations :
        'cas d'un réseau (contenant \\)
        'cas d'un repertoire racine (C:)

        'rootDir (C: pour l'instant) est la racine commune
        Dim rootDir As String
        'subdir est le repertoire principal sans le sens en plus
        Dim subDir As String
        'tabDir contient les différents sous repertoires
        Dim tabDir() As String
        'i : index libre 
        Dim i As Integer

        'teste la chaine de caractère pour déterminer si c'est un réseau

        If dirName.IndexOf("\\") = 0 Then
            'on est sur un réseau, la premiere partie du directory est toujours \\maison
            'donc on récupere la chaine sans premier blackslash
            rootDir = "\"
            subDir = dirName.Substring(2)
            tabDir = subDir.Split("\".ToCharArray)
            Try
                For i = 0 To 1
                    rootDir = rootDir & "\" & tabDir(i)
                Next

                For i = 2 To tabDir.Length - 1
                    rootDir = rootDir & "\" & tabDir(i)
                    If Directory.Exists(rootDir) = False Then
                        'create dir
                        Directory.CreateDirectory(rootDir)
                    End If
                Next

                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            'on est à la racine d'un disque, toute la structure est analysable
            If dirName.IndexOf(":\") <> 1 Then Return False

            rootDir = dirName.Substring(0, 2)
            subDir = dirName.Substring(3)
            tabDir = subDir.Split("\".ToCharArray)
            Try
                For i = 0 To tabDir.Length - 1
                    rootDir = rootDir & "\" & tabDir(i)
                    If Directory.Exists(rootDir) = False Then
                        'create dir
                        Directory.CreateDirectory(rootDir)
                    End If
                Next
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If

    End Function

    'fonctions rendant comme commande "cp -r"
    Public Function Dir_Copy(ByVal srcDir As String, ByVal destDir As String) As Boolean
        Dim tabsubDir() As String
        Dim tabsubFile() As String
        Dim i As Integer
        Dim dirSource As String
        Dim dirDestination As String

        dirSource = DelLastSlash(srcDir)
        dirDestination = DelLastSlash(destDir)


        Try
            'on créer le répertoire 
            DIR_Create(dirDestination)

            'on récupère la liste des sous répertoires 

            tabsubDir = Directory.GetDirectories(dirSource)

            If tabsubDir IsNot Nothing AndAlso tabsubDir.Length > 0 Then
                For i = 0 To tabsubDir.Length - 1
                    tabsubDir(i) = GetShortName(tabsubDir(i))
                    'on vérifie si c'est un répertoire
                    If (File.GetAttributes(dirSource & "\" & tabsubDir(i)) And FileAttributes.Directory) = FileAttributes.Directory Then

                        If Not Dir_Copy(dirSource & "\" & tabsubDir(i), dirDestination & "\" & tabsubDir(i)) Then Return False
                    End If
                Next
            End If

            tabsubFile = Directory.GetFiles(dirSource)
            If tabsubFile IsNot Nothing Then
                If tabsubFile.Length > 0 Then
                    For i = 0 To tabsubFile.Length - 1
                        tabsubFile(i) = GetShortName(tabsubFile(i))
                        File.Copy(dirSource & "\" & tabsubFile(i), dirDestination & "\" & tabsubFile(i), True)
                    Next
                Else
                    Return True
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Private Function DelLastSlash(ByVal p As String) As String
        Dim str1 As String
        Dim findex As Integer
        str1 = p

        findex = str1.LastIndexOf("\")
        If findex = str1.Length - 1 Then
            str1 = str1.Substring(0, str1.Length - 1)
        End If

        Return str1

    End Function

    Private Function GetShortName(ByVal p As String) As String
        Dim str1 As String
        Dim findex As Integer
        str1 = DelLastSlash(p)

        ' sous Mono, GetDirectories/GetFiles joignent le nom par "/"
        findex = str1.LastIndexOfAny("\/".ToCharArray)
        If findex > 0 Then str1 = str1.Substring(findex + 1)

        Return str1

    End Function

End Class
