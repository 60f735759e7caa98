Imports System.Globalization
Imports Medo.Configuration
Namespace Reflection
''' <summary>
''' Holds the interface texts used by the library's dialogs. They are plain shared fields, so
''' SetCulture changes them for the whole process, and code that reads them afterwards sees the new
''' language.
''' </summary>
Public Class Localization

#Region "Language"

#Region "SetCulture"
    ''' <summary>
    ''' The CultureInfo constructor throws for a null or unrecognized name, so such a name never
    ''' reaches the fallback to en-US below.
    ''' </summary>
    Public Shared Sub SetCulture(ByVal cultureName As String)
        ' The string overload only builds a CultureInfo and passes it on, so both overloads reach
        ' the same Select Case and the same English fallback.
        SetCulture(New CultureInfo(cultureName))
    End Sub

    ''' <summary>
    ''' Matching is on the exact culture name. A specific culture that is not listed, such as en-GB
    ''' or hr-BA, takes the Case Else path and gets English, not the texts of its neutral language.
    ''' </summary>
    Public Shared Sub SetCulture(ByVal cultureInfo As CultureInfo)
        ' A Nothing argument throws NullReferenceException here, before any field is written. For
        ' example, "hr-HR" takes the Croatian branch, while "de-DE" takes Case Else, which calls
        ' again with "en-US" and gets English.
        Select Case cultureInfo.Name
            ' Each branch must assign every field in Elements. A field left out of one branch
            ' keeps whatever the previous SetCulture call wrote, so switching languages would show
            ' mixed texts.
            Case "en", "en-US"
                'Medo.Drawing.Printing
                Medo.Reflection.Localization.Elements.Drawing.Printing.PrintDocument.Form = "Print preview..."
                ' In Windows Forms the ampersand marks the next letter as the access key and is
                ' not displayed. The translated texts keep it for the same reason.
                Medo.Reflection.Localization.Elements.Drawing.Printing.PrintDocument.ButtonPrint = "&Print"
                Medo.Reflection.Localization.Elements.Drawing.Printing.PrintDocument.ButtonPrintSetup = "&Print setup..."
                'Medo.Globalization
                Medo.Reflection.Localization.Elements.Globalization.Form = "Select language..."
                ' The class only stores this message; whether the application restarts is decided
                ' by whatever code shows it.
                Medo.Reflection.Localization.Elements.Globalization.MessageRestart = "Application may need to be restarted for changes to take full effect."
                'Medo.Windows.Forms
                Medo.Reflection.Localization.Elements.Windows.Forms.About.Form = "About..."
                ' The About group has four fields, and the English and Croatian branches each set
                ' all four.
                Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelAuthor = "Author:"
                Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelEmail = "E-mail:"
                ' "E-mail:" and "URL:" are the same in both languages, yet every branch still
                ' writes them, so the rule of assigning every field holds.
                Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelURL = "URL:"

                ' Registration lives under Elements.Application, not under Windows.Forms like the
                ' groups around it, so its full path differs from its neighbours'.
                Medo.Reflection.Localization.Elements.Application.Registration.Form = "Registration..."
                Medo.Reflection.Localization.Elements.Application.Registration.LabelApplicationID = "Application ID:"
                Medo.Reflection.Localization.Elements.Application.Registration.LabelName = "Name:"
                Medo.Reflection.Localization.Elements.Application.Registration.LabelCompany = "Company:"
                Medo.Reflection.Localization.Elements.Application.Registration.LabelUnlockKey = "Unlock key:"
                ' The English texts for the unlock and info keys differ, but the Croatian branch
                ' gives both the same text.
                Medo.Reflection.Localization.Elements.Application.Registration.LabelInfoKey = "Info key:"
                Medo.Reflection.Localization.Elements.Application.Registration.ButtonRequest = "Request"
                Medo.Reflection.Localization.Elements.Application.Registration.ButtonRegister = "Register"
                Medo.Reflection.Localization.Elements.Application.Registration.ButtonUnregister = "Unregister"

                ' Login.LabelName is its own field, separate from Registration.LabelName and
                ' NewUser.LabelName, so changing one text leaves the other groups unchanged.
                Medo.Reflection.Localization.Elements.Windows.Forms.Login.Form = "Login..."
                Medo.Reflection.Localization.Elements.Windows.Forms.Login.LabelName = "Name:"
                Medo.Reflection.Localization.Elements.Windows.Forms.Login.LabelPassword = "Password:"

                ' The MessageBox group has nine button fields, from ButtonOK to ButtonClose, and
                ' each language branch assigns all nine.
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonOK = "OK"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonAbort = "Abort"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonRetry = "Retry"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonIgnore = "Ignore"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonYes = "Yes"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonNo = "No"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonCancel = "Cancel"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonHelp = "Help"
                ' The Close text is stored apart from Cancel, so a dialog can label the two
                ' buttons differently.
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonClose = "Close"

                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.Form = "New user..."
                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.LabelName = "Name:"
                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.LabelPassword = "Password:"
                ' LabelPassword2 here and LabelNewPassword2 in PasswordChange hold the same text
                ' but are separate fields, so each must be set in every branch.
                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.LabelPassword2 = "Repeat password:"

                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.Form = "Password change..."
                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.LabelOldPassword = "Old password:"
                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.LabelNewPassword = "New password:"
                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.LabelNewPassword2 = "Repeat password:"

                ' ReadMe has a single field, its window title.
                Medo.Reflection.Localization.Elements.Windows.Forms.ReadMe.Form = "Read me..."

            ' sr-SP-Latn gets the Croatian texts, because there is no separate Serbian set here.
            Case "hr", "hr-HR", "sr-SP-Latn"
                'Medo.Drawing.Printing
                Medo.Reflection.Localization.Elements.Drawing.Printing.PrintDocument.Form = "Pregled ispisa..."
                Medo.Reflection.Localization.Elements.Drawing.Printing.PrintDocument.ButtonPrint = "&Ispis"
                Medo.Reflection.Localization.Elements.Drawing.Printing.PrintDocument.ButtonPrintSetup = "&Postavke ispisa..."
                'Medo.Globalization
                Medo.Reflection.Localization.Elements.Globalization.Form = "Odaberi jezik..."
                ' This and the other Croatian texts contain non-ASCII letters, so the source file
                ' must be saved in an encoding that keeps them, or the screen shows wrong
                ' characters.
                Medo.Reflection.Localization.Elements.Globalization.MessageRestart = "Aplikaciju će možda biti potrebno ponovno pokrenuti kako bi promjena postigla puni efekt."
                'Medo.Windows.Forms
                Medo.Reflection.Localization.Elements.Windows.Forms.About.Form = "O programu..."
                Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelAuthor = "Autor:"
                Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelEmail = "E-mail:"
                Medo.Reflection.Localization.Elements.Windows.Forms.About.LabelURL = "URL:"

                Medo.Reflection.Localization.Elements.Application.Registration.Form = "Registracija..."
                ' The Croatian label differs from the English wording, but it is still assigned to
                ' LabelApplicationID, so the field set is the same as in the English branch.
                Medo.Reflection.Localization.Elements.Application.Registration.LabelApplicationID = "Identifikator:"
                Medo.Reflection.Localization.Elements.Application.Registration.LabelName = "Ime:"
                Medo.Reflection.Localization.Elements.Application.Registration.LabelCompany = "Tvrtka:"
                Medo.Reflection.Localization.Elements.Application.Registration.LabelUnlockKey = "Ključ:"
                ' Croatian gives this label the same text as LabelUnlockKey, so in that language
                ' the two fields can't be told apart by their text.
                Medo.Reflection.Localization.Elements.Application.Registration.LabelInfoKey = "Ključ:"
                Medo.Reflection.Localization.Elements.Application.Registration.ButtonRequest = "Zahtjev"
                Medo.Reflection.Localization.Elements.Application.Registration.ButtonRegister = "Registriraj"
                Medo.Reflection.Localization.Elements.Application.Registration.ButtonUnregister = "Deregistriraj"

                Medo.Reflection.Localization.Elements.Windows.Forms.Login.Form = "Prijava..."
                Medo.Reflection.Localization.Elements.Windows.Forms.Login.LabelName = "Ime:"
                Medo.Reflection.Localization.Elements.Windows.Forms.Login.LabelPassword = "Lozinka:"

                ' Some translations are longer than the English texts, so a dialog that sizes its
                ' buttons to the English words may cut them off.
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonOK = "U redu"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonAbort = "Prekini"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonRetry = "Ponovi"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonIgnore = "Zanemari"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonYes = "Da"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonNo = "Ne"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonCancel = "Odustani"
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonHelp = "Pomoć"
                ' This is the ninth MessageBox assignment in the Croatian branch, matching the
                ' nine in the English branch.
                Medo.Reflection.Localization.Elements.Windows.Forms.MessageBox.ButtonClose = "Zatvori"

                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.Form = "Novi korisnik..."
                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.LabelName = "Ime:"
                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.LabelPassword = "Lozinka:"
                Medo.Reflection.Localization.Elements.Windows.Forms.NewUser.LabelPassword2 = "Ponovi lozinku:"

                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.Form = "Promjena lozinke..."
                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.LabelOldPassword = "Stara lozinka:"
                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.LabelNewPassword = "Nova lozinka:"
                Medo.Reflection.Localization.Elements.Windows.Forms.PasswordChange.LabelNewPassword2 = "Ponovi lozinku:"

                ' This is the last field assignment in the Croatian branch; Elements has no fields
                ' beyond those set above.
                Medo.Reflection.Localization.Elements.Windows.Forms.ReadMe.Form = "Pročitaj me..."

            Case Else
                ' The recursion stops after one level only because "en-US" is listed in the
                ' English case. Without it in that list, this call would repeat until the stack
                ' overflows.
                SetCulture(New CultureInfo("en-US"))

        End Select
    End Sub
#End Region

    ''' <summary>
    ''' These initial values are the English texts, used until SetCulture is first called. They must
    ''' match the English branch, so that choosing English explicitly changes nothing on screen.
    ''' </summary>
    Friend Class Elements
        ''' <summary>
        ''' These types and fields are Friend, so applications using the library cannot reach them
        ''' directly.
        ''' </summary>
        Friend Class Application
            ''' <summary>
            ''' Each field gets its initial value when the runtime first initializes its class,
            ''' which happens before any read or write of a field. A value written by SetCulture is
            ''' therefore never replaced by the initial text afterwards.
            ''' </summary>
            Friend Class Registration
                ''' <summary>
                ''' Form holds the window title. The texts stay plain mutable Shared fields, and
                ''' SetCulture writes them one at a time without a lock, so a read from another
                ''' thread during the call can get some fields in the old language.
                ''' </summary>
                Friend Shared Form As String = "Registration..."
                Friend Shared LabelApplicationID As String = "Application ID:"
                Friend Shared LabelName As String = "Name:"
                Friend Shared LabelCompany As String = "Company:"
                Friend Shared LabelUnlockKey As String = "Unlock key:"
                ''' <summary>
                ''' Its initial value matches the English branch, which keeps the rule given for
                ''' Elements.
                ''' </summary>
                Friend Shared LabelInfoKey As String = "Info key:"
                Friend Shared ButtonRequest As String = "Request"
                Friend Shared ButtonRegister As String = "Register"
                ''' <summary>
                ''' The Registration group has nine fields, and each language branch assigns all
                ''' nine.
                ''' </summary>
                Friend Shared ButtonUnregister As String = "Unregister"
            End Class
        End Class

        ''' <summary>
        ''' Drawing, Printing and Globalization only group fields; none of these classes has
        ''' instance members, so nothing here is meant to be created.
        ''' </summary>
        Friend Class Drawing
            Friend Class Printing
                Friend Class PrintDocument
                    ''' <summary>
                    ''' The three PrintDocument fields are set by every branch, in the same order as
                    ''' they are declared here.
                    ''' </summary>
                    Friend Shared Form As String = "Print preview..."
                    Friend Shared ButtonPrint As String = "&Print"
                    Friend Shared ButtonPrintSetup As String = "&Print setup..."
                End Class
            End Class
        End Class

        ''' <summary>
        ''' Globalization has only two fields, the window title and the restart message.
        ''' </summary>
        Friend Class Globalization
            Friend Shared Form As String = "Select language..."
            Friend Shared MessageRestart As String = "Application may need to be restarted for changes to take full effect."
        End Class

        ''' <summary>
        ''' Windows and Forms hold no fields of their own; they only nest the dialog groups below
        ''' them.
        ''' </summary>
        Friend Class Windows
            Friend Class Forms
                ''' <summary>
                ''' About, Login, NewUser, PasswordChange and ReadMe each have a Form field for the
                ''' window title and Label or Button fields for the controls.
                ''' </summary>
                Friend Class About
                    Friend Shared Form As String = "About..."
                    Friend Shared LabelAuthor As String = "Author:"
                    Friend Shared LabelEmail As String = "E-mail:"
                    Friend Shared LabelURL As String = "URL:"
                End Class
                Friend Class Login
                    Friend Shared Form As String = "Login..."
                    Friend Shared LabelName As String = "Name:"
                    Friend Shared LabelPassword As String = "Password:"
                End Class
                ''' <summary>
                ''' Inside Elements.Windows.Forms, the name MessageBox refers to this class, not to
                ''' the Windows Forms MessageBox, so code here needs the full name to reach the
                ''' framework one.
                ''' </summary>
                Friend Class MessageBox
                    Friend Shared ButtonOK As String = "OK"
                    Friend Shared ButtonAbort As String = "Abort"
                    Friend Shared ButtonRetry As String = "Retry"
                    Friend Shared ButtonIgnore As String = "Ignore"
                    Friend Shared ButtonYes As String = "Yes"
                    Friend Shared ButtonNo As String = "No"
                    Friend Shared ButtonCancel As String = "Cancel"
                    Friend Shared ButtonHelp As String = "Help"
                    ''' <summary>
                    ''' ButtonClose is the last of the nine MessageBox fields, and each needs a line
                    ''' in every language branch.
                    ''' </summary>
                    Friend Shared ButtonClose As String = "Close"
                End Class
                Friend Class NewUser
                    Friend Shared Form As String = "New user..."
                    Friend Shared LabelName As String = "Name:"
                    Friend Shared LabelPassword As String = "Password:"
                    ''' <summary>
                    ''' A field added to any of these classes needs an assignment in the English
                    ''' branch, the Croatian branch and any new branch, or it keeps its old text
                    ''' when the language changes.
                    ''' </summary>
                    Friend Shared LabelPassword2 As String = "Repeat password:"
                End Class
                Friend Class PasswordChange
                    Friend Shared Form As String = "Password change..."
                    Friend Shared LabelOldPassword As String = "Old password:"
                    Friend Shared LabelNewPassword As String = "New password:"
                    ''' <summary>
                    ''' PasswordChange keeps its own repeat-password text rather than sharing the
                    ''' one in NewUser.
                    ''' </summary>
                    Friend Shared LabelNewPassword2 As String = "Repeat password:"
                End Class
                Friend Class ReadMe
                    ''' <summary>
                    ''' ReadMe.Form is the last field here, and both language branches set it last.
                    ''' </summary>
                    Friend Shared Form As String = "Read me..."
                End Class
            End Class
        End Class

    End Class


#End Region

End Class
End Namespace
