Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml

Namespace Configuration
   Public Class XmlConfig
#Region "Fields"

      Private Shared ReadOnly _accessMutex As Mutex = New Mutex(False, "{8A4EE06F-DFFD-4E85-9C32-ECF422DB247E}")

      Private _file As String = String.Empty

      Private _productFolder As String = String.Empty

#End Region

#Region "Constructors"

      ''' <summary>
      ''' Initializes a new instance of the <see cref="XmlConfig" /> class.
      ''' </summary>
      Public Sub New()
         EnsureConfigExists()

      End Sub

#End Region

#Region "Properties"

      ''' <summary>
      ''' Gets the company folder.
      ''' </summary>
      ''' <value>The company folder.</value>
      Public ReadOnly Property CompanyFolder() As String
         Get
            Return "SelviRex"
         End Get
      End Property

      ''' <summary>
      ''' Gets the package configuration file.
      ''' </summary>
      ''' <value>The file path.</value>
      Public ReadOnly Property FilePath() As String
         Get
            Return _file
         End Get
      End Property

      ''' <summary>
      ''' Gets the name of the product's folder in ApplicationData.
      ''' </summary>
      ''' <value>The name of the folder.</value>
      Public ReadOnly Property ProductFolder() As String
         Get
            Return _productFolder
         End Get
      End Property

#End Region

#Region "Methods"

      ''' <summary>
      ''' Gets a value indicating whether the specified key name is true.
      ''' </summary>
      ''' <param name="keyName">The name of the key.</param>
      ''' <returns><c>true</c> if the specified key name is true; otherwise, <c>false</c>.</returns>
      Public Function GetBoolean(keyName As String) As Boolean

         Return GetBoolean(keyName, False)

      End Function

      Public Function GetBoolean(keyName As String, defaultValue As Boolean) As Boolean
         If ReadConfig(keyName) Is Nothing Then

            SetValue(keyName, defaultValue)

            Return defaultValue
         Else

            Dim value As Boolean = Nothing

            If Boolean.TryParse(ReadConfig(keyName), value) Then

               Return value
            Else

               SetValue(keyName, defaultValue)

               Return defaultValue
            End If
         End If
      End Function

      ''' <summary>
      ''' Gets the specified 32-bit signed integer.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <returns>The specified 32-bit signed integer.</returns>
      Public Function GetInt32(keyName As String) As Int32

         Return GetInt32(keyName, 0)

      End Function

      Public Function GetInt32(keyName As String, defaultValue As Int32) As Int32
         If ReadConfig(keyName) Is Nothing Then

            SetValue(keyName, defaultValue)

            Return defaultValue
         Else

            Dim value As Int32 = Nothing

            If Int32.TryParse(ReadConfig(keyName), value) Then

               Return value
            Else

               SetValue(keyName, defaultValue)

               Return defaultValue
            End If
         End If
      End Function

      ''' <summary>
      ''' Gets the specified 64-bit signed integer.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <returns>The specified 64-bit signed integer.</returns>
      Public Function [GetInt64](keyName As String) As Long

         Return [GetInt64](keyName, 0)

      End Function

      Public Function [GetInt64](keyName As String, defaultValue As Long) As Long
         If ReadConfig(keyName) Is Nothing Then

            SetValue(keyName, defaultValue)

            Return defaultValue
         Else

            Dim value As Long = Nothing

            If Long.TryParse(ReadConfig(keyName), value) Then

               Return value
            Else

               SetValue(keyName, defaultValue)

               Return defaultValue
            End If
         End If
      End Function

      ''' <summary>
      ''' Gets the specified name.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <returns>The specified string.</returns>
      Public Function GetString(keyName As String) As String

         Return GetString(keyName, String.Empty)

      End Function

      Public Function GetString(keyName As String, defaultValue As String) As String
         Dim value As String = ReadConfig(keyName)

         If value Is Nothing Then

            SetValue(keyName, defaultValue)

            Return defaultValue
         Else
            Return value
         End If
      End Function

      ''' <summary>
      ''' Gets the specified 32-bit unsigned integer.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <returns>The specified 32-bit unsigned integer.</returns>
      Public Function [GetUInt32](keyName As String) As UInt32

         Return [GetUInt32](keyName, 0)

      End Function

      Public Function [GetUInt32](keyName As String, defaultValue As UInt32) As UInt32
         If ReadConfig(keyName) Is Nothing Then

            SetValue(keyName, defaultValue)

            Return defaultValue
         Else

            Dim value As UInt32 = Nothing

            If UInt32.TryParse(ReadConfig(keyName), value) Then

               Return value
            Else

               SetValue(keyName, defaultValue)

               Return defaultValue
            End If
         End If
      End Function

      ''' <summary>
      ''' Gets the specified 64-bit unsigned integer.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <returns>The specified 64-bit unsigned integer.</returns>
      Public Function GetUInt64(keyName As String) As UInt64

         Return GetUInt64(keyName, 0)

      End Function

      Public Function GetUInt64(keyName As String, defaultValue As UInt64) As UInt64
         If ReadConfig(keyName) Is Nothing Then

            SetValue(keyName, defaultValue)

            Return defaultValue
         Else

            Dim value As UInt64 = Nothing

            If UInt64.TryParse(ReadConfig(keyName), value) Then

               Return value
            Else

               SetValue(keyName, defaultValue)

               Return defaultValue
            End If
         End If
      End Function

      ''' <summary>
      ''' Sets the value.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <param name="value">The value.</param>
      Public Sub SetValue(keyName As String, value As Object)
         WriteConfig(keyName, Convert.ToString(value))
      End Sub

      ''' <summary>
      ''' Ensures the config exists.
      ''' </summary>
      Private Sub EnsureConfigExists()
         Try
            If String.IsNullOrEmpty(_file) Then _file = GetConfigDefaultFile()

            If Not (File.Exists(_file)) Then CreateDefaultConfig()
         Catch
            Throw
         End Try

      End Sub

      ''' <summary>
      ''' Creates the default config.
      ''' </summary>
      Private Sub CreateDefaultConfig()

         Dim folder As String

         Try
            ' Make sure only one thread is messing with the configuration at once.
            _accessMutex.WaitOne()
            ' Make sure the config folder exists
            folder = Path.GetDirectoryName(_file)
            If Directory.Exists(folder) = False Then
               Directory.CreateDirectory(folder)
            End If

            ' Create the file
            Using streamWriter As StreamWriter = New StreamWriter(_file, False, System.Text.Encoding.UTF8)

               streamWriter.WriteLine("<?xml version=""1.0"" encoding=""UTF-8"" ?>")
               streamWriter.WriteLine("<!DOCTYPE configuration PUBLIC ""-//DOT NET/DTD 2.1.0.0/EN"" """ + "" + """>")
               streamWriter.WriteLine("<configuration>")
               streamWriter.WriteLine("  <sections></sections>")
               streamWriter.WriteLine("  <settings></settings>")
               streamWriter.WriteLine("</configuration>")
               streamWriter.WriteLine("")
            End Using

         Catch
            Throw
         Finally
            _accessMutex.ReleaseMutex()
         End Try
      End Sub

      ''' <summary>
      ''' Gets the config default file.
      ''' </summary>
      ''' <returns>System.String.</returns>
      Private Function GetConfigDefaultFile() As String
         Dim assembly As Assembly = Assembly.GetEntryAssembly

         _productFolder = String.Format("{0}-{1}", assembly.GetName().Name, assembly.GetName().Version.Major)

         Return Path.Combine(Path.Combine({System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}),
                                          Me.CompanyFolder,
                                          _productFolder,
                                          "Configuration.xml")

      End Function
      ''' <summary>
      ''' Reads the configuration.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <returns>System.String.</returns>
      Private Function ReadConfig(keyName As String) As String
         Dim returnValue As String = Nothing

         EnsureConfigExists()

         Dim xmlDoc = New XmlDocument
         xmlDoc.XmlResolver = Nothing

         Try
            ' Make sure only one thread is messing with the configuration at once.
            _accessMutex.WaitOne()
            ' Open the file for reading
            Using file As FileStream = New FileStream(_file, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
               xmlDoc.Load(file)
            End Using

            ' Read in the current value, if it's there
            Dim settingElement = xmlDoc.DocumentElement.SelectSingleNode(String.Format("settings/setting[@name='{0}']",
                                                                                       keyName))

            If Not (settingElement Is Nothing) Then
               returnValue = settingElement.Attributes.GetNamedItem("value").Value
            End If

         Catch xException As XmlException


            ResetXmlConfig()

         Catch
            Throw
         Finally
            _accessMutex.ReleaseMutex()
         End Try

         Return returnValue

      End Function

      Private Sub ResetXmlConfig()
         Try
            ' Remove the malformed config file & re-init the configuration
            File.Delete(_file)

            EnsureConfigExists()


         Catch
            Throw
         End Try
      End Sub

      ''' <summary>
      ''' Writes the configuration.
      ''' </summary>
      ''' <param name="keyName">Name of the key.</param>
      ''' <param name="value">The value.</param>
      Private Sub WriteConfig(keyName As String, value As String)

         EnsureConfigExists()

         Dim xmlDoc = New XmlDocument
         xmlDoc.XmlResolver = Nothing

         Try
            ' Make sure only one thread is messing with the configuration at once.
            _accessMutex.WaitOne()

            ' Open the file for reading
            Using file As FileStream = New FileStream(_file, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
               xmlDoc.Load(file)
            End Using

            'read out the sections
            Dim settingElement As XmlElement = xmlDoc.DocumentElement.SelectSingleNode(String.Format("settings/setting[@name='{0}']",
                                                                                                    keyName))

            If Not (settingElement Is Nothing) Then
               'the value exists, update it
               settingElement.Attributes.GetNamedItem("value").Value = value
            Else
               'the value does not exist, create it
               settingElement = xmlDoc.CreateElement("setting")
               settingElement.SetAttribute("name", keyName)
               settingElement.SetAttribute("value", value)

               Dim parent = xmlDoc.DocumentElement.SelectSingleNode("settings")

               If Not (parent Is Nothing) Then
                  parent.AppendChild(settingElement)
               Else
                  parent = xmlDoc.DocumentElement
                  parent.AppendChild(xmlDoc.CreateElement("settings"))
                  parent = xmlDoc.DocumentElement.SelectSingleNode("settings")
                  parent.AppendChild(settingElement)
               End If
            End If

            ' Save the document to the file.
            xmlDoc.Save(_file)
         Catch xException As XmlException

            ResetXmlConfig()
            ' The reset file is well formed, so the value is written into it.
            WriteConfig(keyName, value)

         Catch
            Throw
         Finally
            _accessMutex.ReleaseMutex()
         End Try
      End Sub

#End Region

   End Class
End Namespace
