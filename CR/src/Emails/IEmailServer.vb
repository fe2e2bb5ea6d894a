Imports System.Security
Imports System.Net.Mail
Namespace Emails
''' <summary>
''' SMTP settings shared by senders; SmptType picks how the connection is made.
''' </summary>
Public Interface ISMPTDetails

    ''' <summary>
    ''' Gets 0r sets the SMTP Server used to send mail.
    ''' </summary>
    Property SMTPServer As String
    ''' <summary>
    ''' Gets 0r sets the SMTP Servers username used by this User when sending an email.
    ''' </summary>
    Property SMTPUserName As String
    ''' <summary>
    ''' Gets 0r sets the SMPT Servers password used by this User when sending an email - This is probably only relevant when sending...so if loading a list of users and not sending you would not need this.
    ''' </summary>
    Property Password As String
    ''' <summary>
    ''' Gets or sets the SMPT port used by this User when sending email
    ''' </summary>
    Property SMPTPort As Integer
    ''' <summary>
    ''' gets or sets the type of smpt connection. This is important to make sure we actually send mail sucessfully
    ''' </summary>
    Property SmptType As SMPTType

End Interface

Public Interface IEmailserverDetails
    Inherits ISMPTDetails


    ''' <summary>
    ''' Sender address used on outgoing mail.
    ''' </summary>
    Property AddressFrom As String

End Interface
''' <summary>
''' Values start at 1, so an unset SmptType (0) matches no member; check for that before sending.
''' </summary>
Public Enum SMPTType
    'Important - ensure SMPT setup allows default credentials is IIS is enabled
    DefaultSMPT = 1
    Gmail = 2
    ''' <summary>
    ''' This will add the application name and hostname to the subject line
    ''' </summary>
    Default_With_Identification = 3
End Enum
End Namespace
