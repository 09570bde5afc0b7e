Imports System.Net.Mail
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Threading


Public Class Pk18Az

    Private taskList As New List(Of String)()
    Private communicationLog As New List(Of KeyValuePair(Of Date, String))()
    Private userPreferences As New Dictionary(Of String, String)()

    ' 1. Sub to Add a New Task
    Public Sub AddTask(ByVal taskDescription As String)
        If Not String.IsNullOrWhiteSpace(taskDescription) Then
            taskList.Add(taskDescription)
            Console.WriteLine($"Task Added: {taskDescription}")
        Else
            Console.WriteLine("Error: Task description cannot be empty.")
        End If
    End Sub

    ' 2. Sub to Remove a Task by its Index
    Public Sub RemoveTask(ByVal taskIndex As Integer)
        If taskIndex >= 0 AndAlso taskIndex < taskList.Count Then
            Dim removedTask As String = taskList(taskIndex)
            taskList.RemoveAt(taskIndex)
            Console.WriteLine($"Task Removed: {removedTask}")
        Else
            Console.WriteLine("Error: Invalid task index.")
        End If
    End Sub

    ' 3. Sub to Log a Communication Entry
    Public Sub LogCommunication(ByVal logMessage As String)
        Dim timestamp As Date = Date.Now
        communicationLog.Add(New KeyValuePair(Of Date, String)(timestamp, logMessage))
        Console.WriteLine($"Communication Logged at {timestamp}: {logMessage}")
    End Sub

    ' 4. Sub to Clear All Tasks
    Public Sub ClearAllTasks()
        taskList.Clear()
        Console.WriteLine("All tasks have been cleared.")
    End Sub

    ' 5. Sub to Send an Email (SMTP server from SMTP_HOST and SMTP_PORT)
    Public Sub SendEmail(ByVal toEmail As String, ByVal subject As String, ByVal body As String)
        Try
            Using smtpClient As New SmtpClient(If(Environment.GetEnvironmentVariable("SMTP_HOST"), "smtp.example.com")) ' SMTP server address
                smtpClient.Port = CInt(If(Environment.GetEnvironmentVariable("SMTP_PORT"), "587"))
                smtpClient.Credentials = New System.Net.NetworkCredential("user@example.com", "password")
                smtpClient.EnableSsl = True

                Using mailMessage As New MailMessage()
                    mailMessage.From = New MailAddress("user@example.com")
                    mailMessage.To.Add(toEmail)
                    mailMessage.Subject = subject
                    mailMessage.Body = body

                    smtpClient.Send(mailMessage)
                    Console.WriteLine($"Email sent to {toEmail}")
                End Using
            End Using
        Catch ex As Exception
            Console.WriteLine($"Failed to send email: {ex.Message}")
        End Try
    End Sub

    ' 6. Sub to Save Tasks to a File
    Public Sub SaveTasksToFile(ByVal filePath As String)
        Try
            File.WriteAllLines(filePath, taskList)
            Console.WriteLine($"Tasks saved to {filePath}")
        Catch ex As Exception
            Console.WriteLine($"Error saving tasks: {ex.Message}")
        End Try
    End Sub

    ' 7. Sub to Load Tasks from a File
    Public Sub LoadTasksFromFile(ByVal filePath As String)
        Try
            taskList.AddRange(File.ReadAllLines(filePath))
            Console.WriteLine($"Tasks loaded from {filePath}")
        Catch ex As Exception
            Console.WriteLine($"Error loading tasks: {ex.Message}")
        End Try
    End Sub

    ' 8. Sub to Display All Tasks in the Console
    Public Sub DisplayAllTasks()
        If taskList.Count = 0 Then
            Console.WriteLine("No tasks available.")
        Else
            Console.WriteLine("Current Tasks:")
            For i As Integer = 0 To taskList.Count - 1
                Console.WriteLine($"{i + 1}. {taskList(i)}")
            Next
        End If
    End Sub

    ' 9. Sub to Update User Preferences (a simple Dictionary)
    Public Sub SetUserPreference(ByVal key As String, ByVal value As String)
        If userPreferences.ContainsKey(key) Then
            userPreferences(key) = value
        Else
            userPreferences.Add(key, value)
        End If
        Console.WriteLine($"Preference set: {key} = {value}")
    End Sub

    ' 10. Function to Get the Total Number of Tasks
    Public Function GetTotalTaskCount() As Integer
        Return taskList.Count
    End Function

    ' 11. Function to Check if a Task Exists
    Public Function DoesTaskExist(ByVal taskDescription As String) As Boolean
        Return taskList.Contains(taskDescription)
    End Function

    ' 12. Function to Retrieve a Task by Index
    Public Function GetTaskByIndex(ByVal taskIndex As Integer) As String
        If taskIndex >= 0 AndAlso taskIndex < taskList.Count Then
            Return taskList(taskIndex)
        Else
            Return "Invalid Index"
        End If
    End Function

    ' 13. Function to Search for Tasks Containing a Keyword
    Public Function SearchTasks(ByVal keyword As String) As List(Of String)
        Return taskList.Where(Function(task) task.Contains(keyword)).ToList()
    End Function

    ' 14. Function to Get the Most Recent Log Entry
    Public Function GetLastLogEntry() As String
        If communicationLog.Count > 0 Then
            Dim lastLog = communicationLog.Last()
            Return $"[{lastLog.Key}] {lastLog.Value}"
        Else
            Return "No communication logs available."
        End If
    End Function

    ' 15. Function to Validate if an Input is a Valid Email Format
    Public Function IsValidEmail(ByVal email As String) As Boolean
        Dim emailRegex As New Regex("^[^@\s]+@[^@\s]+\.[^@\s]+$")
        Return emailRegex.IsMatch(email)
    End Function

    ' 16. Function to Retrieve a User Preference by Key
    Public Function GetUserPreference(ByVal key As String) As String
        If userPreferences.ContainsKey(key) Then
            Return userPreferences(key)
        Else
            Return "Preference not found."
        End If
    End Function

    ' 17. Function to Generate a Task Report
    Public Function GenerateTaskReport() As String
        Dim report As New System.Text.StringBuilder()
        report.AppendLine("=== Task Report ===")
        For i As Integer = 0 To taskList.Count - 1
            report.AppendLine($"{i + 1}. {taskList(i)}")
        Next
        report.AppendLine("=== Communication Log ===")
        For Each log In communicationLog
            report.AppendLine($"[{log.Key}] {log.Value}")
        Next
        Return report.ToString()
    End Function


    ' 18. `Sub` to Process a List of Tasks Asynchronously (Simulating Async Task)
    Public Async Function ProcessTasksAsync(ByVal onProgress As Action(Of Integer)) As Task
        Dim totalTasks As Integer = taskList.Count
        For i As Integer = 0 To totalTasks - 1
            ' Simulate processing delay
            Await Task.Delay(500)
            ' Report progress
            onProgress?.Invoke(CInt((i + 1) * 100 / totalTasks))
        Next
        Console.WriteLine("All tasks processed asynchronously.")
    End Function

    ' 19. `Function` to Extract URLs from a Text
    Public Function ExtractUrls(ByVal text As String) As List(Of String)
        Dim urls As New List(Of String)
        Dim regex As New Regex("(https?://[^\s]+)")
        For Each match As Match In regex.Matches(text)
            urls.Add(match.Value)
        Next
        Return urls
    End Function

    ' 20. `Function` to Encrypt a String using AES
    Public Function EncryptString(ByVal plainText As String, ByVal key As String) As String
        Using aes As New AesCryptoServiceProvider()
            aes.Key = System.Text.Encoding.UTF8.GetBytes(key.PadRight(32).Substring(0, 32)).Take(32).ToArray()
            aes.IV = New Byte(15) {}
            Using encryptor As ICryptoTransform = aes.CreateEncryptor(aes.Key, aes.IV)
                Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(plainText)
                Dim encryptedBytes As Byte() = encryptor.TransformFinalBlock(buffer, 0, buffer.Length)
                Return Convert.ToBase64String(encryptedBytes)
            End Using
        End Using
    End Function

    ' 21. `Function` to Decrypt a String using AES
    Public Function DecryptString(ByVal cipherText As String, ByVal key As String) As String
        Using aes As New AesCryptoServiceProvider()
            aes.Key = System.Text.Encoding.UTF8.GetBytes(key.PadRight(32).Substring(0, 32)).Take(32).ToArray()
            aes.IV = New Byte(15) {}
            Using decryptor As ICryptoTransform = aes.CreateDecryptor(aes.Key, aes.IV)
                Dim buffer As Byte() = Convert.FromBase64String(cipherText)
                Dim decryptedBytes As Byte() = decryptor.TransformFinalBlock(buffer, 0, buffer.Length)
                Return System.Text.Encoding.UTF8.GetString(decryptedBytes)
            End Using
        End Using
    End Function

    ' 22. `Function` to Generate a Unique Identifier (UUID-like)
    Public Function GenerateUniqueId() As String
        ' Create a timestamp component
        Dim timestamp As String = DateTime.UtcNow.ToString("yyyyMMddHHmmssfff") ' e.g., 20231201123045123

        ' Create a random component using a GUID
        Dim randomPart As String = System.Guid.NewGuid().ToString("N").Substring(0, 8) ' 8 characters from a GUID

        ' Combine the timestamp and random part to form the unique ID
        Return $"{timestamp}-{randomPart}"
    End Function


    ' 23. `Function` to Calculate the Levenshtein Distance between Two Strings
    Public Function CalculateLevenshteinDistance(ByVal s1 As String, ByVal s2 As String) As Integer
        Dim len1 As Integer = s1.Length
        Dim len2 As Integer = s2.Length
        Dim distanceMatrix As Integer(,) = New Integer(len1, len2) {}

        For i As Integer = 0 To len1
            distanceMatrix(i, 0) = i
        Next
        For j As Integer = 0 To len2
            distanceMatrix(0, j) = j
        Next

        For i As Integer = 1 To len1
            For j As Integer = 1 To len2
                Dim cost As Integer = If(s1(i - 1) = s2(j - 1), 0, 1)
                distanceMatrix(i, j) = Math.Min(Math.Min(distanceMatrix(i - 1, j) + 1, distanceMatrix(i, j - 1) + 1), distanceMatrix(i - 1, j - 1) + cost)
            Next
        Next

        Return distanceMatrix(len1, len2)
    End Function

    ' 24. `Function` to Convert a String to a Byte Array using GZip Compression
    Public Function CompressString(ByVal text As String) As Byte()
        Dim compressedData As Byte()
        Dim buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(text)

        Using ms As New MemoryStream()
            Using gzip As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
                gzip.Write(buffer, 0, buffer.Length)
            End Using
            compressedData = ms.ToArray()
        End Using

        Return compressedData
    End Function

    ' 25. `Function` to Decompress a GZip String from a Byte Array
    Public Function DecompressString(ByVal compressedData As Byte()) As String
        Dim decompressedString As String

        Using ms As New MemoryStream(compressedData)
            Using gzip As New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Decompress)
                Using reader As New StreamReader(gzip)
                    decompressedString = reader.ReadToEnd()
                End Using
            End Using
        End Using

        Return decompressedString
    End Function

    ' 26. `Function` to Analyze Sentiment in a Text
    Public Function AnalyzeSentiment(ByVal text As String) As String
        Dim positiveWords As String() = {"happy", "good", "great", "positive", "love"}
        Dim negativeWords As String() = {"sad", "bad", "terrible", "negative", "hate"}

        Dim positiveCount As Integer = positiveWords.Count(Function(word) text.IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0)
        Dim negativeCount As Integer = negativeWords.Count(Function(word) text.IndexOf(word, StringComparison.OrdinalIgnoreCase) >= 0)

        If positiveCount > negativeCount Then
            Return "Positive Sentiment"
        ElseIf negativeCount > positiveCount Then
            Return "Negative Sentiment"
        Else
            Return "Neutral Sentiment"
        End If
    End Function

    ' 27. `Function` to Generate an HTML Table from a List of Objects
    Public Function GenerateHtmlTable(Of T)(ByVal items As IEnumerable(Of T)) As String
        Dim properties = GetType(T).GetProperties()
        Dim htmlBuilder As New System.Text.StringBuilder()

        htmlBuilder.AppendLine("<table border='1'>")
        htmlBuilder.AppendLine("<tr>")

        For Each prop In properties
            htmlBuilder.AppendLine($"<th>{prop.Name}</th>")
        Next

        htmlBuilder.AppendLine("</tr>")

        For Each item In items
            htmlBuilder.AppendLine("<tr>")
            For Each prop In properties
                htmlBuilder.AppendLine($"<td>{System.Net.WebUtility.HtmlEncode(prop.GetValue(item)?.ToString())}</td>")
            Next
            htmlBuilder.AppendLine("</tr>")
        Next

        htmlBuilder.AppendLine("</table>")
        Return htmlBuilder.ToString()
    End Function

    ' 28. `Function` to Calculate the Factorial of a Number
    Public Function CalculateFactorial(ByVal n As Integer) As Long
        If n < 0 Then
            Throw New ArgumentException("Factorial is not defined for negative numbers.")
        ElseIf n = 0 OrElse n = 1 Then
            Return 1
        End If
        Return n * CalculateFactorial(n - 1)
    End Function

    ' 29. `Function` to Find the Longest Common Substring between Two Strings
    Public Function FindLongestCommonSubstring(ByVal str1 As String, ByVal str2 As String) As String
        Dim len1 As Integer = str1.Length
        Dim len2 As Integer = str2.Length
        Dim longestSubstring As String = ""
        Dim maxLength As Integer = 0
        Dim lengthMatrix As Integer(,) = New Integer(len1, len2) {}

        For i As Integer = 0 To len1 - 1
            For j As Integer = 0 To len2 - 1
                If str1(i) = str2(j) Then
                    If i = 0 OrElse j = 0 Then
                        lengthMatrix(i, j) = 1
                    Else
                        lengthMatrix(i, j) = lengthMatrix(i - 1, j - 1) + 1
                    End If

                    If lengthMatrix(i, j) > maxLength Then
                        maxLength = lengthMatrix(i, j)
                        longestSubstring = str1.Substring(i - maxLength + 1, maxLength)
                    End If
                Else
                    lengthMatrix(i, j) = 0
                End If
            Next
        Next

        Return longestSubstring
    End Function

    ' 30. `Function` to Generate a Random Password
    Public Function GenerateRandomPassword(ByVal length As Integer, ByVal includeSymbols As Boolean) As String
        Dim validChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"
        If includeSymbols Then
            validChars += "!@#$%^&*()-_=+[]{}|;:,.<>?/"
        End If

        Using rng As New RNGCryptoServiceProvider()
            Return New String(Enumerable.Repeat(validChars, length).Select(Function(s) s(GetSecureRandomIndex(rng, s.Length))).ToArray())
        End Using
    End Function

    ' Returns a cryptographically secure index below the given maximum
    Private Shared Function GetSecureRandomIndex(ByVal rng As RandomNumberGenerator, ByVal maxExclusive As Integer) As Integer
        Dim bytes(3) As Byte
        rng.GetBytes(bytes)
        Return CInt(BitConverter.ToUInt32(bytes, 0) Mod CUInt(maxExclusive))
    End Function

    ' 31. `Function` to Convert a String to Title Case
    Public Function ConvertToTitleCase(ByVal input As String) As String
        Dim cultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim textInfo = cultureInfo.TextInfo
        Return textInfo.ToTitleCase(input.ToLower())
    End Function

    ' 32. `Function` to Perform a Binary Search on a Sorted List
    Public Function BinarySearch(ByVal sortedList As List(Of Integer), ByVal target As Integer) As Integer
        Dim left As Integer = 0
        Dim right As Integer = sortedList.Count - 1

        While left <= right
            Dim mid As Integer = (left + right) \ 2
            If sortedList(mid) = target Then
                Return mid
            ElseIf sortedList(mid) < target Then
                left = mid + 1
            Else
                right = mid - 1
            End If
        End While

        Return -1 ' Target not found
    End Function

    ' 33. `Function` to Generate Fibonacci Sequence up to a Limit
    Public Function GenerateFibonacciSequence(ByVal limit As Integer) As List(Of Integer)
        Dim fibonacciList As New List(Of Integer) From {0, 1}

        While True
            Dim nextNumber As Integer = fibonacciList(fibonacciList.Count - 1) + fibonacciList(fibonacciList.Count - 2)
            If nextNumber > limit Then Exit While
            fibonacciList.Add(nextNumber)
        End While

        Return fibonacciList
    End Function

    ' 34. `Function` to Parse a CSV and Convert it to a Dictionary of Lists
    Public Function ParseCsv(ByVal csvContent As String) As Dictionary(Of String, List(Of String))
        Dim lines As String() = csvContent.Split(Environment.NewLine.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        Dim headers As String() = lines(0).Split(","c)
        Dim columnNames As List(Of String) = headers.Select(Function(h) h.Trim()).ToList()
        Dim csvData As New Dictionary(Of String, List(Of String))
        For Each columnName In columnNames
            csvData(columnName) = New List(Of String)()
        Next

        For i As Integer = 1 To lines.Length - 1
            Dim rowValues As String() = lines(i).Split(","c)
            Dim rowList As List(Of String) = rowValues.Select(Function(value) value.Trim()).ToList()
            For j As Integer = 0 To columnNames.Count - 1
                If j < rowList.Count Then
                    csvData(columnNames(j)).Add(rowList(j))
                Else
                    csvData(columnNames(j)).Add("") ' Add empty string for missing values
                End If
            Next
        Next

        Return csvData
    End Function

    ' 35. `Function` to Validate if a String is a Valid IP Address
    Public Function IsValidIpAddress(ByVal ip As String) As Boolean
        Dim parts As String() = ip.Split("."c)
        If parts.Length <> 4 Then
            Return False
        End If

        For Each part In parts
            Dim num As Integer
            If Not Integer.TryParse(part, num) OrElse num < 0 OrElse num > 255 Then
                Return False
            End If
        Next

        Return True
    End Function

    ' 36. `Function` to Sort a List of Strings using a Bubble Sort Algorithm
    Public Function BubbleSortStrings(ByVal strings As List(Of String)) As List(Of String)
        Dim n As Integer = strings.Count
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - i - 2
                If String.Compare(strings(j), strings(j + 1), StringComparison.Ordinal) > 0 Then
                    Dim temp As String = strings(j)
                    strings(j) = strings(j + 1)
                    strings(j + 1) = temp
                End If
            Next
        Next

        Return strings
    End Function

    ' 37. `Function` to Check if an Integer is a Palindrome
    Public Function IsPalindrome(ByVal num As Integer) As Boolean
        Dim original As Integer = num
        Dim reversed As Integer = 0

        While num > 0
            reversed = reversed * 10 + num Mod 10
            num \= 10
        End While

        Return original = reversed
    End Function

    ' 38. `Function` to Merge Two Dictionaries and Resolve Conflicts
    Public Function MergeDictionaries(ByVal firstDict As Dictionary(Of String, String), ByVal secondDict As Dictionary(Of String, String)) As Dictionary(Of String, String)
        Dim mergedDict As New Dictionary(Of String, String)(firstDict)

        For Each kvp In secondDict
            If mergedDict.ContainsKey(kvp.Key) Then
                ' Resolve conflict by joining values (example)
                mergedDict(kvp.Key) = $"Conflict: {mergedDict(kvp.Key)} vs {kvp.Value}"
            Else
                mergedDict.Add(kvp.Key, kvp.Value)
            End If
        Next

        Return mergedDict
    End Function

    ' 39. `Function` to Calculate the Sum of Divisors for a Positive Integer
    Public Function SumOfDivisors(ByVal number As Integer) As Integer
        Dim sum As Integer = 0
        For i As Integer = 1 To number \ 2
            If number Mod i = 0 Then
                sum += i
            End If
        Next
        Return sum
    End Function

    ' 40. `Function` to Check if Two Lists Have Common Elements
    Public Function FindCommonElements(Of T)(ByVal list1 As List(Of T), ByVal list2 As List(Of T), ByVal comparer As IEqualityComparer(Of T)) As List(Of T)
        Return list1.Intersect(list2, comparer).ToList()
    End Function

    ' 41. `Function` to Encode a QR Code Graphic in Base64
    Public Function Base64Encode(ByVal plainText As String) As String
        ' Create the QR code data from the text
        Dim qrData As Object = CreateQrCode(plainText)

        ' Get the PNG graphic of the QR code (with a specified size)
        Dim qrCode As New PngByteQRCode(qrData)
        Dim graphic As Byte() = qrCode.GetGraphic(20)

        ' Convert the graphic into a Base64 string
        Return Convert.ToBase64String(graphic)
    End Function

    ' 42. `Function` to Create the QR Code data of a text
    Public Function CreateQrCode(ByVal plainText As String) As Object
        Return New QRCodeGenerator().CreateQrCode(plainText, QRCodeGenerator.ECCLevel.Q)
    End Function

    ' 43. `Function` to Multiply Two Matrices
    Public Function MultiplyMatrices(ByVal matrix1 As Integer(,), ByVal matrix2 As Integer(,)) As Integer(,)
        Dim rows1 As Integer = matrix1.GetLength(0)
        Dim cols1 As Integer = matrix1.GetLength(1)
        Dim rows2 As Integer = matrix2.GetLength(0)
        Dim cols2 As Integer = matrix2.GetLength(1)

        If cols1 <> rows2 Then
            Throw New ArgumentException("Matrix dimensions do not match for multiplication.")
        End If

        Dim result(rows1 - 1, cols2 - 1) As Integer

        For i As Integer = 0 To rows1 - 1
            For j As Integer = 0 To cols2 - 1
                result(i, j) = 0
                For k As Integer = 0 To cols1 - 1
                    result(i, j) += matrix1(i, k) * matrix2(k, j)
                Next
            Next
        Next

        Return result
    End Function

    ' 44. `Function` to Calculate the Standard Deviation of a List of Numbers
    Public Function CalculateStandardDeviation(ByVal numbers As List(Of Double)) As Double
        Dim mean As Double = numbers.Average()
        Dim sumOfSquares As Double = numbers.Select(Function(n) Math.Pow(n - mean, 2)).Average()
        Return Math.Sqrt(sumOfSquares)
    End Function

    ' 45. `Function` to Create a Maze Represented by a Boolean Matrix
    Public Function GenerateMaze(ByVal width As Integer, ByVal height As Integer) As Boolean(,)
        Dim maze(width - 1, height - 1) As Boolean
        Dim rand As New Random()

        ' Initialize all cells to wall (false)
        Dim stack As New Stack(Of Tuple(Of Integer, Integer, Integer, Integer))() ' a cell and the cell it is reached from
        Dim startX As Integer = rand.Next(0, width)
        Dim startY As Integer = rand.Next(0, height)

        stack.Push(New Tuple(Of Integer, Integer, Integer, Integer)(startX, startY, startX, startY))
        While stack.Count > 0
            Dim current As Tuple(Of Integer, Integer, Integer, Integer) = stack.Pop()
            Dim x As Integer = current.Item1
            Dim y As Integer = current.Item2

            If maze(x, y) Then Continue While
            maze(x, y) = True
            maze((x + current.Item3) \ 2, (y + current.Item4) \ 2) = True ' Open the wall in between

            ' Add the neighbors two cells away, in random order
            Dim neighbors As New List(Of Tuple(Of Integer, Integer)) From {
            New Tuple(Of Integer, Integer)(x + 2, y),
            New Tuple(Of Integer, Integer)(x - 2, y),
            New Tuple(Of Integer, Integer)(x, y + 2),
            New Tuple(Of Integer, Integer)(x, y - 2)
        }

            For Each neighbor In neighbors.OrderBy(Function(n) rand.Next())
                Dim nx As Integer = neighbor.Item1
                Dim ny As Integer = neighbor.Item2

                If nx >= 0 AndAlso nx < width AndAlso ny >= 0 AndAlso ny < height AndAlso Not maze(nx, ny) Then
                    stack.Push(New Tuple(Of Integer, Integer, Integer, Integer)(nx, ny, x, y))
                End If
            Next
        End While

        Return maze
    End Function

    ' 46. `Function` to Create a Bloom Filter for Set Membership Tests
    Public Function CreateBloomFilter(ByVal expectedNumberOfItems As Integer, ByVal numberOfHashFunctions As Integer) As Func(Of String, Boolean)
        Dim bitArray(expectedNumberOfItems - 1) As Boolean
        Dim random As New Random()

        ' Create hash functions
        Dim hashFunctions = Enumerable.Range(0, numberOfHashFunctions).Select(Function(i)
                                                                                  Dim seed As Integer = random.Next()
                                                                                  Return Function(item As String) CInt(Math.Abs(CLng(item.GetHashCode()) + seed) Mod expectedNumberOfItems)
                                                                              End Function).ToArray()

        ' Bloom filter implementation
        Return Function(item As String) As Boolean
                   ' Assume the item is probably in the set
                   Dim probablyInSet As Boolean = True

                   ' Apply each hash function
                   For Each hashFunction In hashFunctions
                       probablyInSet = probablyInSet AndAlso bitArray(hashFunction(item))
                   Next

                   ' Mark the bit in the array
                   For Each hashFunction In hashFunctions
                       bitArray(hashFunction(item)) = True
                   Next

                   Return probablyInSet
               End Function
    End Function

    ' 47. `Sub` to Create a Throttled Action Execution
    Public Function CreateThrottledAction(ByVal action As Action, ByVal intervalMilliseconds As Integer) As Action
        Dim lastExecutionTime As DateTime = DateTime.MinValue
        Return Sub()
                   Dim currentTime As DateTime = DateTime.Now
                   If (currentTime - lastExecutionTime).TotalMilliseconds >= intervalMilliseconds Then
                       action.Invoke()
                       lastExecutionTime = currentTime
                   End If
               End Sub
    End Function

    ' 48. `Function` to Solve the Nth Root of a Number using Newton's Method for Roots
    Public Function CalculateNthRoot(ByVal number As Double, ByVal degree As Integer, ByVal precision As Double) As Double
        Dim guess As Double = number / 2
        While Math.Abs(Math.Pow(guess, degree) - number) > precision
            guess = guess - (Math.Pow(guess, degree) - number) / (degree * Math.Pow(guess, degree - 1))
        End While
        Return guess
    End Function

    ' `Function` to Lazily Create a Shared Instance
    Public Function GetSingletonInstance() As Object
        Static instance As Object = Nothing
        Static syncRoot As Object = New Object()

        If instance Is Nothing Then
            SyncLock syncRoot
                If instance Is Nothing Then
                    instance = New Object()
                End If
            End SyncLock
        End If

        Return instance
    End Function

    ' `Function` to Run a Simple Genetic Algorithm
    Public Function RunGeneticAlgorithm(ByVal populationSize As Integer, ByVal generations As Integer, ByVal fitnessFunction As Func(Of Double, Double)) As Double
        Dim random As New Random()
        Dim population As List(Of Double) = Enumerable.Range(0, populationSize).Select(Function(i) random.NextDouble() * 100).ToList()

        For generation As Integer = 1 To generations
            ' Keep the fittest half
            population = population.OrderByDescending(Function(individual) fitnessFunction(individual)).Take(populationSize \ 2).ToList()

            ' Breed offspring with a small mutation
            Dim offspring As New List(Of Double)()
            While offspring.Count < populationSize
                Dim parent1 As Double = population(random.Next(population.Count))
                Dim parent2 As Double = population(random.Next(population.Count))
                Dim child As Double = (parent1 + parent2) / 2 + random.NextDouble() * 10 - 5
                offspring.Add(child)
            End While

            population.AddRange(offspring)
        Next

        Return population.OrderByDescending(Function(individual) fitnessFunction(individual)).First()
    End Function

    ' `Function` to Evaluate an Arithmetic Expression
    Public Function EvaluateExpression(ByVal expression As String) As Double
        Dim table As New DataTable()
        Dim result As Object = table.Compute(expression, String.Empty)
        Return Convert.ToDouble(result)
    End Function

    ' 49. `Function` to Retry a Factory Call
    Public Function CreateObjectPool(Of T)(ByVal objectFactory As Func(Of T),
                                       ByVal maxRetries As Integer,
                                       ByVal delayMilliseconds As Integer) As T
        Dim attempts As Integer = 0
        Dim result As T

        While True
            Try
                result = objectFactory.Invoke()
                Exit While
            Catch ex As Exception
                attempts += 1
                If attempts > maxRetries Then
                    Throw
                End If
                Threading.Thread.Sleep(delayMilliseconds)
            End Try
        End While

        Return result
    End Function


    ' 50. `Function` to Implement a Simple Turtle Graphics System
    Public Function SimulateTurtleGraphics(ByVal lineCount As Integer, ByVal lineLength As Double, ByVal angleChange As Double) As String
        ' Initialize turtle's state
        Dim result As New System.Text.StringBuilder()

        Dim drawLine As Action(Of Integer, Double, Double) = Sub(remainingLines As Integer, currentLength As Double, currentAngle As Double)
                           If remainingLines > 0 Then
                               ' Add the current line segment to the result
                               result.AppendLine($"Line: Length={currentLength}, Angle={currentAngle}")
                               drawLine(remainingLines - 1, currentLength, currentAngle + angleChange)
                           End If
                       End Sub

        ' Start drawing
        drawLine(lineCount, lineLength, 90) ' Start with angle 90 (pointing upwards)

        Return result.ToString()
    End Function

    Public Function CreateThreadPool(poolSize As Integer) As Action(Of Action)
        Dim tasks As New Queue(Of Threading.Thread)
        Dim poolLock As New Object()

        Return Sub(task As Action)
                   SyncLock poolLock
                       While tasks.Count >= poolSize
                           If tasks.Count > 0 AndAlso Not tasks.Peek().IsAlive Then
                               tasks.Dequeue()
                           Else
                               System.Threading.Thread.Sleep(100) ' Sleep to avoid busy waiting
                           End If
                       End While

                       Dim thread As New System.Threading.Thread(Sub() task.Invoke())
                       tasks.Enqueue(thread)
                       thread.Start()
                   End SyncLock
               End Sub
    End Function


    Public Function FindShortestPath(graph As Dictionary(Of String, Dictionary(Of String, Integer)), start As String, [end] As String) As List(Of String)
        ' Create a dictionary to hold the shortest distance to each node
        Dim nodes = graph.Keys.Union(graph.Values.SelectMany(Function(edges) edges.Keys)).ToList() ' nodes that are only targets too
        Dim shortestDistance = nodes.ToDictionary(Function(node) node, Function(node) Integer.MaxValue)
        Dim previousNode = nodes.ToDictionary(Function(node) node, Function(node) DirectCast(Nothing, String))

        ' Distance from start node to start node is zero
        shortestDistance(start) = 0
        Dim unvisitedNodes = New HashSet(Of String)(nodes)

        ' Dijkstra's algorithm
        While unvisitedNodes.Count > 0
            ' Find the node with the smallest distance
            Dim currentNode As String = unvisitedNodes.OrderBy(Function(node) shortestDistance(node)).First()
            unvisitedNodes.Remove(currentNode)

            ' Unreachable nodes cannot improve any distance
            If shortestDistance(currentNode) = Integer.MaxValue Then Continue While

            ' Update distances to neighboring nodes
            For Each neighbor In If(graph.ContainsKey(currentNode), graph(currentNode).Keys, Enumerable.Empty(Of String)())
                Dim tentativeDistance As Integer = shortestDistance(currentNode) + graph(currentNode)(neighbor)
                If tentativeDistance < shortestDistance(neighbor) Then
                    shortestDistance(neighbor) = tentativeDistance
                    previousNode(neighbor) = currentNode
                End If
            Next
        End While

        ' Build the path from start to end (none when end cannot be reached)
        Dim path = New List(Of String)
        If shortestDistance([end]) = Integer.MaxValue Then Return path
        Dim currentStep As String = [end]
        While currentStep IsNot Nothing
            path.Add(currentStep)
            currentStep = previousNode(currentStep)
        End While
        path.Reverse()
        Return path
    End Function

    Public Function SimulateGameOfLife(grid As Boolean(,), generations As Integer) As Boolean(,)
        Dim width As Integer = grid.GetLength(0)
        Dim height As Integer = grid.GetLength(1)

        Dim currentGrid = CType(grid.Clone(), Boolean(,))

        For gen As Integer = 1 To generations
            Dim nextGrid(width - 1, height - 1) As Boolean

            For x As Integer = 0 To width - 1
                For y As Integer = 0 To height - 1
                    Dim liveNeighbors As Integer = 0

                    ' Count live neighbors
                    For dx As Integer = -1 To 1
                        For dy As Integer = -1 To 1
                            If dx = 0 AndAlso dy = 0 Then Continue For ' Skip the current cell

                            Dim nx As Integer = (x + dx + width) Mod width ' Wrap around
                            Dim ny As Integer = (y + dy + height) Mod height ' Wrap around

                            If currentGrid(nx, ny) Then
                                liveNeighbors += 1
                            End If
                        Next
                    Next

                    ' Apply the rules of the game
                    If currentGrid(x, y) Then
                        nextGrid(x, y) = (liveNeighbors = 2 OrElse liveNeighbors = 3)
                    Else
                        nextGrid(x, y) = (liveNeighbors = 3)
                    End If
                Next
            Next

            ' Move to the next generation
            currentGrid = nextGrid
        Next

        Return currentGrid
    End Function


    Public Function ParseXmlToDictionary(xmlString As String) As Dictionary(Of String, String)
        Dim xmlDoc As New Xml.XmlDocument()
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(xmlString)

        Dim resultDict = New Dictionary(Of String, String)()

        For Each node As Xml.XmlNode In xmlDoc.SelectNodes("//*") ' Select all nodes
            For Each attr As Xml.XmlAttribute In node.Attributes
                resultDict($"{node.Name}.{attr.Name}") = attr.Value ' Use node and attribute names as keys
            Next
        Next

        Return resultDict
    End Function

    ' 51. `Function` to Implement a Simple Pub/Sub System
    Public Function SimplePubSub() As (Subscribe As Action(Of String, Action(Of Object)), Publish As Action(Of String, Object))
        Dim subscribers As New Dictionary(Of String, List(Of Action(Of Object)))()

        Dim subscribe As Action(Of String, Action(Of Object)) = Sub(topic As String, callback As Action(Of Object))
                            If Not subscribers.ContainsKey(topic) Then
                                subscribers(topic) = New List(Of Action(Of Object))()
                            End If
                            subscribers(topic).Add(callback)
                        End Sub

        Dim publish As Action(Of String, Object) = Sub(topic As String, message As Object)
                          If subscribers.ContainsKey(topic) Then
                              For Each callback In subscribers(topic)
                                  callback.Invoke(message)
                              Next
                          End If
                      End Sub

        Return (subscribe, publish)
    End Function

    ' 52. `Function` to Convert a matrix to a grayscale image
    Public Function ConvertToGrayscaleImage(matrix As Integer(,)) As String
        Dim width As Integer = matrix.GetLength(0)
        Dim height As Integer = matrix.GetLength(1)

        Dim maxValue As Integer = matrix.Cast(Of Integer).Max()
        Dim minValue As Integer = matrix.Cast(Of Integer).Min()

        Dim grayscaleBuilder = New System.Text.StringBuilder()

        For x As Integer = 0 To width - 1
            For y As Integer = 0 To height - 1
                Dim normalizedValue As Double = (matrix(x, y) - minValue) / Math.Max(maxValue - minValue, 1)
                Dim grayscale As Integer = CInt(normalizedValue * 255)
                grayscaleBuilder.Append($"[R{grayscale}G{grayscale}B{grayscale}] ")
            Next
            grayscaleBuilder.AppendLine()
        Next

        Return grayscaleBuilder.ToString()
    End Function

    ' 53. `Function` to Process a Command List and Create a Macro
    Public Function CreateMacro(ByVal commands As List(Of Tuple(Of Integer, Integer, String)), ByVal maxCount As Integer) As Func(Of Integer, Integer, String)
        ' Check if a single function should be called for majority of the points
        Dim shouldUseMajority As Boolean = If(maxCount > 0,
            commands.GroupBy(Function(command) command.Item3).Count() = 1, True)

        If shouldUseMajority Then
            ' Find the most common function
            Dim mostCommonFunctionName As String = commands.
                GroupBy(Function(command) command.Item3).
                OrderByDescending(Function(group) group.Count()).
                First().
                Key

            ' Create a function that always calls the most common function name
            Return Function(x As Integer, y As Integer) mostCommonFunctionName
        Else
            ' Split along the dimension with more distinct values
            Dim splitDimension As Integer = If(commands.Select(Function(command) command.Item1).Distinct().Count() > commands.Select(Function(command) command.Item2).Distinct().Count(), 1, 2)
            Dim values As List(Of Integer) = commands.Select(Function(command) If(splitDimension = 1, command.Item1, command.Item2)).Distinct().OrderBy(Function(v) v).ToList()
            Dim median As Integer = values((values.Count - 1) \ 2)

            ' Partition commands into groups based on the median
            Dim lowerCommands = commands.Where(Function(command) If(splitDimension = 1, command.Item1, command.Item2) <= median).ToList()
            Dim upperCommands = commands.Where(Function(command) If(splitDimension = 1, command.Item1, command.Item2) > median).ToList()

            ' Recursively create nested functions
            Dim lowerFunction = CreateMacro(lowerCommands, maxCount - 1)
            Dim upperFunction = If(upperCommands.Count > 0, CreateMacro(upperCommands, maxCount - 1), lowerFunction) ' no upper half when all commands share one position

            ' Return a function that calls the appropriate nested function
            Return Function(x As Integer, y As Integer)
                       If (splitDimension = 1 AndAlso x <= median) OrElse (splitDimension = 2 AndAlso y <= median) Then
                           Return lowerFunction(x, y)
                       Else
                           Return upperFunction(x, y)
                       End If
                   End Function
        End If
    End Function

    ' `Function` to Summarize a Text by Scoring its Sentences
    Public Function SummarizeText(ByVal text As String, ByVal sentenceCount As Integer) As String
        ' Split the text into trimmed, non-empty sentences
        Dim sentences As List(Of String) = text.Split("."c).Select(Function(s) s.Trim()).Where(Function(s) Not String.IsNullOrWhiteSpace(s)).ToList()

        ' Count how often each word occurs
        Dim wordCounts As Dictionary(Of String, Integer) = sentences.SelectMany(Function(s) s.Split(" "c)).GroupBy(Function(word) word).ToDictionary(Function(group) group.Key, Function(group) group.Count())

        ' Calculate the IDF of each word
        Dim idf As Dictionary(Of String, Double) = wordCounts.ToDictionary(Function(kvp) kvp.Key, Function(kvp) Math.Log(sentences.Count / kvp.Value))

        ' Score each sentence by the average IDF of its words
        Dim scoredSentences As List(Of String) = sentences.Select(Function(sentence)
                                                                      Dim words As String() = sentence.Split(" "c)
                                                                      Return sentence & "|" & CStr(words.Sum(Function(word) idf(word)) / words.Length)
                                                                  End Function).ToList()

        ' Take the highest scoring sentences
        Dim topSentences As List(Of String) = scoredSentences.OrderByDescending(Function(s) Double.Parse(s.Split("|"c)(1))).Take(sentenceCount).Select(Function(s) s.Split("|"c)(0)).ToList()

        Return String.Join(". ", topSentences) & "."
    End Function

End Class
