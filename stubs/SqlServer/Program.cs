// Stand-in for SQL Server: not the real server; speaks enough TDS 7.4 and SQL Server Browser for System.Data.SqlClient and keeps each database as a SQLite file.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

// Accepts TCP clients and serves each one on its own background thread, while a second background
// thread, if UDP 1434 can be bound, answers SQL Server Browser requests with this listener's port.
// Catalogue maps database names to SQLite files listed in catalogue.txt and handles create,
// attach, detach, drop, backup and restore, taking a lock while it reads or rewrites that list.
// Session reads TDS messages, matches a few administrative T-SQL statements by regular expression,
// passes every other statement to SQLite and writes the results back as TDS tokens.
var port = int.Parse(args.Length > 0 ? args[0] : Environment.GetEnvironmentVariable("SQLSTANDIN_PORT") ?? "14330");
var dataFolder = Path.GetFullPath(args.Length > 1 ? args[1] : Environment.GetEnvironmentVariable("SQLSTANDIN_DATA") ?? "data");
Directory.CreateDirectory(dataFolder);
var catalogue = new Catalogue(dataFolder);
// Mono resolves this machine's own name to its interface addresses, not 127.0.0.1: listen on those too.
var listener = new TcpListener(IPAddress.Any, port);
listener.Start();
port = ((IPEndPoint)listener.LocalEndpoint).Port;
try
{
    var browser = new UdpClient(new IPEndPoint(IPAddress.Any, 1434));
    new Thread(() => Catalogue.AnswerBrowser(browser, port)) { IsBackground = true }.Start();
}
catch (SocketException exception) { Console.Error.WriteLine("SQL Server Browser not answering on UDP 1434: " + exception.Message); }
Console.WriteLine($"Listening on 127.0.0.1:{port}, data folder {dataFolder}");
while (true)
{
    var client = listener.AcceptTcpClient();
    new Thread(() => new Session(catalogue, client).Run()) { IsBackground = true }.Start();
}

class SqlFault(int number, string message) : Exception(message)
{
    public int Number = number;
}

// The databases: name -> SQLite file, kept in catalogue.txt of the data folder; backups in a file of its own format.
class Catalogue(string dataFolder)
{
    public const string Instance = "BELNOTEC", Master = "master", BackupMark = "SQL Server stand-in backup";
    string CatalogueFile => Path.Combine(dataFolder, "catalogue.txt");

    public static void AnswerBrowser(UdpClient browser, int port)
    {
        while (true)
        {
            try
            {
                var from = new IPEndPoint(IPAddress.Any, 0);
                var request = browser.Receive(ref from);
                var instance = Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd('\0');
                if (request[0] != 3 && !(request[0] == 4 && instance.Equals(Instance, StringComparison.OrdinalIgnoreCase))) continue;
                // The version in this reply is fixed, whereas SQL Server reports its own build.
                var text = Encoding.ASCII.GetBytes($"ServerName;{Environment.MachineName};InstanceName;{Instance};IsClustered;No;Version;15.0.2000.5;tcp;{port};;");
                var reply = new byte[text.Length + 3];
                reply[0] = 5;
                BitConverter.GetBytes((ushort)text.Length).CopyTo(reply, 1);
                text.CopyTo(reply, 3);
                browser.Send(reply, reply.Length, from);
            }
            catch (Exception exception) when (exception is SocketException or IndexOutOfRangeException or ArgumentException) { }
        }
    }

    public Dictionary<string, string> Load()
    {
        var databases = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        lock (this)
            if (File.Exists(CatalogueFile))
                foreach (var line in File.ReadAllLines(CatalogueFile).Where(line => line.Contains('\t')))
                    databases[line.Split('\t')[0]] = line.Split('\t')[1];
        return databases;
    }

    void Save(Dictionary<string, string> databases) => File.WriteAllLines(CatalogueFile, databases.Select(database => database.Key + "\t" + database.Value));

    public string PathOf(string name)
    {
        return Load().TryGetValue(name, out var path) ? path : throw new SqlFault(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
    }

    public bool Exists(string name) => name.Equals(Master, StringComparison.OrdinalIgnoreCase) || Load().ContainsKey(name);

    public void Register(string name, string path, Action makeFile)
    {
        lock (this)
        {
            var databases = Load();
            if (databases.ContainsKey(name) || name.Equals(Master, StringComparison.OrdinalIgnoreCase))
                throw new SqlFault(1801, $"Database '{name}' already exists. Choose a different database name.");
            makeFile();
            databases[name] = path;
            Save(databases);
        }
    }

    public string Unregister(string name, int number, string message)
    {
        lock (this)
        {
            var databases = Load();
            if (!databases.Remove(name, out var path)) throw new SqlFault(number, message);
            Save(databases);
            return path;
        }
    }

    public void Create(string name)
    {
        var path = Path.Combine(dataFolder, name + ".mdf");
        Register(name, path, () =>
        {
            if (File.Exists(path)) throw new SqlFault(5170, $"Cannot create file '{path}' because it already exists.");
            // CREATE DATABASE here makes a single empty file and no log file, whereas SQL Server
            // creates both a data file and a log file.
            File.WriteAllBytes(path, []);
        });
    }

    public void Attach(string name, string path) => Register(name, path, () =>
    {
        if (!File.Exists(path)) throw new SqlFault(5120, $"Unable to open the physical file \"{path}\". Operating system error 2: \"2(The system cannot find the file specified.)\".");
    });

    public void Drop(string name) => File.Delete(Unregister(name, 3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission."));

    public void Detach(string name) => Unregister(name, 15010, $"The database '{name}' does not exist. Supply a valid database name.");

    public void Backup(string name, string file, string user)
    {
        var path = PathOf(name);
        byte[] bytes;
        lock (this) bytes = File.ReadAllBytes(path);
        try
        {
            // File.Create replaces any existing file, so WITH INIT makes no difference here; SQL
            // Server appends a new backup set to existing media unless INIT is given.
            using var writer = new BinaryWriter(File.Create(file));
            foreach (var text in new[] { BackupMark, name, name, path, name + "_log", Path.ChangeExtension(path, null) + "_log.ldf", user, Environment.MachineName })
                writer.Write(text);
            writer.Write(DateTime.Now.ToBinary());
            writer.Write(bytes.Length);
            writer.Write(bytes);
        }
        catch (Exception exception) when (exception is IOException or UnauthorizedAccessException)
        {
            throw new SqlFault(3201, $"Cannot open backup device '{file}'. Operating system error: {exception.Message}");
        }
    }

    // A backup set: DatabaseName, LogicalData, PhysicalData, LogicalLog, PhysicalLog, UserName, ServerName, date, bytes.
    public static (string[] Texts, DateTime Date, byte[] Bytes) ReadBackup(string file, int position)
    {
        try
        {
            using var reader = new BinaryReader(File.OpenRead(file));
            if (reader.ReadString() != BackupMark) throw new InvalidDataException();
            var texts = Enumerable.Range(0, 7).Select(_ => reader.ReadString()).ToArray();
            var date = DateTime.FromBinary(reader.ReadInt64());
            var bytes = reader.ReadBytes(reader.ReadInt32());
            // Each file holds exactly one backup set here, so only position 1 can be read; SQL
            // Server media can hold several sets, chosen by WITH FILE.
            if (position != 1) throw new SqlFault(3206, $"The backup set at position {position} on device '{file}' does not exist.");
            return (texts, date, bytes);
        }
        catch (Exception exception) when (exception is not SqlFault)
        {
            throw new SqlFault(3241, $"The media family on device '{file}' is incorrectly formed or cannot be opened. {exception.Message}");
        }
    }

    public void Restore(string name, string file, int position, Dictionary<string, string> moves)
    {
        var (texts, _, bytes) = ReadBackup(file, position);
        foreach (var logical in moves.Keys.Where(logical => !logical.Equals(texts[1], StringComparison.OrdinalIgnoreCase) && !logical.Equals(texts[3], StringComparison.OrdinalIgnoreCase)))
            throw new SqlFault(3234, $"Logical file '{logical}' is not part of database '{name}'.");
        var path = moves.TryGetValue(texts[1], out var moved) ? moved : texts[2];
        Register(name, path, () =>
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllBytes(path, bytes);
        });
    }
}

// One client connection: TDS packets in, tokens out.
class Session(Catalogue catalogue, TcpClient client)
{
    static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34];
    const string Value = @"(@\w+|N?'(?:[^']|'')*'|\[(?:[^\]]|\]\])*\]|[\w.]+)";
    readonly NetworkStream network = client.GetStream();
    readonly MemoryStream buffer = new();
    BinaryWriter output;
    int packetSize = 4096;
    string user = "", loginDatabase = Catalogue.Master, database = Catalogue.Master;
    Dictionary<string, object> parameters = new(StringComparer.OrdinalIgnoreCase);
    byte doneToken = 0xFD;

    public void Run()
    {
        output = new BinaryWriter(buffer);
        try
        {
            while (true)
            {
                var (type, payload, reset) = Receive();
                if (reset) database = loginDatabase;
                switch (type)
                {
                    case 0x12: PreLogin(); break;
                    case 0x10: Login(payload); break;
                    case 0x01: Batch(Encoding.Unicode.GetString(payload, BitConverter.ToInt32(payload, 0), payload.Length - BitConverter.ToInt32(payload, 0))); break;
                    case 0x03: Rpc(new BinaryReader(new MemoryStream(payload))); break;
                    case 0x06: Done(0xFD, 0x20, 0, 0); break;
                    default: Error(new SqlFault(50000, $"TDS message type {type} is not supported.")); Done(0xFD, 2, 0, 0); break;
                }
                Send();
            }
        }
        catch (Exception exception) when (exception is IOException or EndOfStreamException or SocketException) { }
        finally { client.Close(); }
    }

    (byte Type, byte[] Payload, bool Reset) Receive()
    {
        var message = new MemoryStream();
        var header = new byte[8];
        bool reset = false;
        do
        {
            network.ReadExactly(header);
            reset |= (header[1] & 0x08) != 0;
            var body = new byte[((header[2] << 8) | header[3]) - 8];
            network.ReadExactly(body);
            message.Write(body);
        } while ((header[1] & 0x01) == 0);
        return (header[0], message.ToArray(), reset);
    }

    void Send()
    {
        var data = buffer.ToArray();
        buffer.SetLength(0);
        byte packetNumber = 1;
        var offset = 0;
        do
        {
            var size = Math.Min(packetSize - 8, data.Length - offset);
            var packet = new byte[size + 8];
            packet[0] = 4;
            packet[1] = (byte)(offset + size == data.Length ? 1 : 0);
            packet[2] = (byte)((size + 8) >> 8);
            packet[3] = (byte)(size + 8);
            packet[6] = packetNumber++;
            Array.Copy(data, offset, packet, 8, size);
            network.Write(packet);
            offset += size;
        } while (offset < data.Length);
    }

    void PreLogin()
    {
        // Options VERSION, ENCRYPTION (not supported), INSTOPT (ok), MARS (off); then their data.
        byte[][] options = [[0, 0, 21, 0, 6], [1, 0, 27, 0, 1], [2, 0, 28, 0, 1], [4, 0, 29, 0, 1]];
        foreach (var option in options) output.Write(option);
        output.Write(new byte[] { 0xFF, 15, 0, 0x07, 0xD0, 0, 0, 2, 0, 0 });
    }

    /// <summary>
    /// No password is read or checked here, unlike SQL Server, which authenticates the login; only
    /// the user name, the requested database and the packet size are taken from the login record.
    /// </summary>
    void Login(byte[] payload)
    {
        string Field(int at) => Encoding.Unicode.GetString(payload, BitConverter.ToUInt16(payload, at), BitConverter.ToUInt16(payload, at + 2) * 2);
        user = Field(40);
        var requested = Field(68);
        if (requested != "" && !catalogue.Exists(requested))
        {
            Error(new SqlFault(4060, $"Cannot open database \"{requested}\" requested by the login. The login failed."), 11);
            Done(0xFD, 2, 0, 0);
            return;
        }
        loginDatabase = database = requested == "" ? Catalogue.Master : requested;
        EnvironmentChange(1, database, Catalogue.Master);
        Token(0xE3, () => { output.Write((byte)7); output.Write((byte)5); output.Write(Collation); output.Write((byte)0); });
        Token(0xAD, () =>
        {
            output.Write((byte)1);
            output.Write(new byte[] { 0x74, 0, 0, 4 });
            Text8("SQL Server stand-in");
            output.Write(new byte[] { 15, 0, 0x07, 0xD0 });
        });
        var size = Math.Clamp(BitConverter.ToInt32(payload, 8), 512, 32767);
        EnvironmentChange(4, size.ToString(), packetSize.ToString());
        Done(0xFD, 0, 0, 0);
        packetSize = size;
    }

    void Batch(string text)
    {
        parameters = new(StringComparer.OrdinalIgnoreCase);
        doneToken = 0xFD;
        Execute(text, 0xFD);
    }

    void Rpc(BinaryReader reader)
    {
        reader.BaseStream.Position = reader.ReadInt32();
        var nameLength = reader.ReadUInt16();
        var procedure = nameLength == 0xFFFF ? (reader.ReadUInt16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(reader.ReadBytes(nameLength * 2));
        reader.ReadUInt16();
        var values = new List<(string Name, object Value)>();
        string statement;
        try
        {
            while (reader.BaseStream.Position < reader.BaseStream.Length)
            {
                var name = Encoding.Unicode.GetString(reader.ReadBytes(reader.ReadByte() * 2));
                reader.ReadByte();
                values.Add((name, ReadParameter(reader)));
            }
            // Only sp_executesql runs in this stub, and any other procedure gets error 2812,
            // whereas SQL Server runs any stored procedure that exists.
            if (!procedure.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) || values.Count < 1 || values[0].Value is not string text)
                throw new SqlFault(2812, $"Could not find stored procedure '{procedure}'.");
            statement = text;
            // @params declares the names of the values that follow it; each value comes with its name.
            var declared = values.Count > 1 ? Regex.Matches(values[1].Value as string ?? "", @"@\w+").Select(match => match.Value).ToList() : [];
            parameters = new(StringComparer.OrdinalIgnoreCase);
            for (var index = 2; index < values.Count; index++)
                parameters[values[index].Name != "" ? values[index].Name : declared[index - 2]] = values[index].Value;
        }
        catch (SqlFault fault)
        {
            Error(fault);
            Done(0xFE, 2, 0, 0);
            return;
        }
        doneToken = 0xFF;
        if (Execute(statement, 0xFE))
        {
            output.Write((byte)0x79);
            output.Write(0);
            Done(0xFE, 0, 0, 0);
        }
    }

    static object ReadParameter(BinaryReader reader)
    {
        string Unicode(byte[] bytes) => bytes == null ? null : Encoding.Unicode.GetString(bytes);
        switch (reader.ReadByte())
        {
            case 0x26:
                reader.ReadByte();
                return reader.ReadByte() switch { 0 => null, 1 => (int)reader.ReadByte(), 2 => (int)reader.ReadInt16(), 4 => reader.ReadInt32(), _ => reader.ReadInt64() };
            case 0xE7:
            case 0xEF:
                var maximum = reader.ReadUInt16();
                reader.ReadBytes(5);
                if (maximum == 0xFFFF) return Unicode(ReadPartLengthPrefixed(reader));
                var length = reader.ReadUInt16();
                return length == 0xFFFF ? null : Unicode(reader.ReadBytes(length));
            case 0x63:
                reader.ReadInt32();
                reader.ReadBytes(5);
                var textLength = reader.ReadInt32();
                return textLength < 0 ? null : Unicode(reader.ReadBytes(textLength));
            // Only integer and character parameter types are read here, and any other type gives
            // error 8016, whereas SQL Server accepts the other TDS parameter types as well.
            case var type: throw new SqlFault(8016, $"Parameter type 0x{type:X2} is not supported.");
        }
    }

    static byte[] ReadPartLengthPrefixed(BinaryReader reader)
    {
        if (reader.ReadUInt64() == ulong.MaxValue) return null;
        var bytes = new MemoryStream();
        for (var chunk = reader.ReadInt32(); chunk != 0; chunk = reader.ReadInt32()) bytes.Write(reader.ReadBytes(chunk));
        return bytes.ToArray();
    }

    // Runs one batch or statement; on error sends ERROR and the final DONE with the error bit. Returns whether it succeeded.
    bool Execute(string statement, byte finalToken)
    {
        try
        {
            Run(statement);
            if (finalToken == 0xFD) Done(0xFD, 0, 0, 0);
            return true;
        }
        catch (Exception exception)
        {
            Error(exception as SqlFault ?? new SqlFault(50000, exception.Message));
            Done(finalToken, 2, 0, 0);
            return false;
        }
    }

    void Run(string statement)
    {
        var text = Regex.Replace(statement, @"\s+", " ").Trim().TrimEnd(';').Trim();
        Match match = null;
        bool Is(string pattern) => (match = Regex.Match(text, "^" + pattern.Replace("%v", Value) + "$", RegexOptions.IgnoreCase)).Success;
        string Name(int group) => Resolve(match.Groups[group].Value);
        string FilePath(int group) => Name(group).Replace('\\', '/');
        if (Is(@"SELECT DB_NAME\(database_id\) AS Name, physical_name AS PrimaryFilePath FROM sys\.master_files WHERE file_id = 1 AND database_id > 4 ORDER BY Name"))
            Table(["Name", "PrimaryFilePath"], [typeof(string), typeof(string)],
                catalogue.Load().OrderBy(database => database.Key, StringComparer.OrdinalIgnoreCase).Select(database => new object[] { database.Key, database.Value }).ToList());
        else if (Is(@"SELECT COUNT\(\*\) FROM sys\.databases WHERE name = %v"))
            Table([""], [typeof(int)], [[catalogue.Load().ContainsKey(Name(1)) ? 1 : 0]]);
        else if (Is(@"BACKUP DATABASE %v TO DISK = %v(?: WITH INIT)?"))
            catalogue.Backup(Name(1), FilePath(2), user);
        else if (Is(@"RESTORE (HEADERONLY|FILELISTONLY) FROM DISK = %v(?: WITH FILE = %v)?"))
        {
            var (texts, date, bytes) = Catalogue.ReadBackup(FilePath(2), match.Groups[3].Success ? Convert.ToInt32(Name(3)) : 1);
            if (match.Groups[1].Value.Equals("HEADERONLY", StringComparison.OrdinalIgnoreCase))
                Table(["BackupName", "BackupDescription", "BackupType", "ExpirationDate", "Compressed", "Position", "DeviceType", "UserName", "ServerName", "DatabaseName", "BackupStartDate", "BackupSize"],
                    [typeof(string), typeof(string), typeof(int), typeof(string), typeof(int), typeof(int), typeof(int), typeof(string), typeof(string), typeof(string), typeof(DateTime), typeof(long)],
                    [[texts[0] + "-Full Database Backup", null, 1, null, 0, 1, 2, texts[5], texts[6], texts[0], date, (long)bytes.Length]]);
            else
                Table(["LogicalName", "PhysicalName", "Type"], [typeof(string), typeof(string), typeof(string)], [[texts[1], texts[2], "D"], [texts[3], texts[4], "L"]]);
        }
        else if (Is(@"RESTORE DATABASE %v FROM DISK = %v(?: WITH (.*))?"))
        {
            var options = match.Groups[3].Value;
            var position = Regex.Match(options, @"\bFILE = " + Value, RegexOptions.IgnoreCase);
            var moves = Regex.Matches(options, $@"\bMOVE {Value} TO {Value}", RegexOptions.IgnoreCase)
                .ToDictionary(move => Resolve(move.Groups[1].Value), move => Resolve(move.Groups[2].Value).Replace('\\', '/'), StringComparer.OrdinalIgnoreCase);
            catalogue.Restore(Name(1), FilePath(2), position.Success ? Convert.ToInt32(Resolve(position.Groups[1].Value)) : 1, moves);
        }
        else if (Is(@"EXEC(?:UTE)? sp_attach_db (?:@dbname = )?%v, (?:@filename1 = )?%v"))
            catalogue.Attach(Name(1), FilePath(2));
        else if (Is(@"EXEC(?:UTE)? sp_detach_db (?:@dbname = )?%v"))
            catalogue.Detach(Name(1));
        else if (Is(@"DECLARE (@\w+) NVARCHAR\(MAX\) = (.+); EXEC(?:UTE)? \(\1\)"))
            Run(string.Concat(Regex.Matches(match.Groups[2].Value, @"N?'(?:[^']|'')*'|QUOTENAME\((@\w+)\)|@\w+", RegexOptions.IgnoreCase)
                .Select(part => part.Groups[1].Success ? "[" + Resolve(part.Groups[1].Value).Replace("]", "]]") + "]" : Resolve(part.Value))));
        else if (Is(@"CREATE DATABASE %v"))
            catalogue.Create(Name(1));
        else if (Is(@"DROP DATABASE %v"))
            catalogue.Drop(Name(1));
        else if (Is(@"USE %v"))
        {
            var name = Name(1);
            if (!catalogue.Exists(name)) throw new SqlFault(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
            EnvironmentChange(1, name, database);
            database = name;
        }
        else
            RunSqlite(statement);
    }

    string Resolve(string token)
    {
        if (token.StartsWith('@'))
            return parameters.TryGetValue(token, out var value) ? Convert.ToString(value, CultureInfo.InvariantCulture) : throw new SqlFault(137, $"Must declare the scalar variable \"{token}\".");
        if (token.StartsWith('[')) return token[1..^1].Replace("]]", "]");
        if (token.StartsWith('\'') || token.StartsWith("N'", StringComparison.OrdinalIgnoreCase)) return token[(token.IndexOf('\'') + 1)..^1].Replace("''", "'");
        return token;
    }

    void RunSqlite(string statement)
    {
        // master is a new in-memory SQLite database for each statement, so nothing created there
        // persists, unlike SQL Server's master; other databases also open a new connection for
        // each statement, so no transaction or temporary table outlives a single statement.
        var path = database.Equals(Catalogue.Master, StringComparison.OrdinalIgnoreCase) ? ":memory:" : catalogue.PathOf(database);
        using var connection = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = path, Mode = SqliteOpenMode.ReadWrite, Pooling = false }.ToString());
        connection.Open();
        using var command = connection.CreateCommand();
        // T-SQL's N'...' literals are plain SQLite strings.
        command.CommandText = Regex.Replace(statement, @"\bN('(?:[^']|'')*')|('(?:[^']|'')*')", "$1$2", RegexOptions.IgnoreCase);
        foreach (var parameter in parameters) command.Parameters.AddWithValue(parameter.Key, parameter.Value ?? DBNull.Value);
        // Apart from the N prefixes, the text reaches SQLite unchanged, so T-SQL that SQLite does
        // not understand fails here even though SQL Server would run it.
        using var reader = command.ExecuteReader();
        do
        {
            if (reader.FieldCount == 0) continue;
            var rows = new List<object[]>();
            while (reader.Read())
            {
                var row = new object[reader.FieldCount];
                reader.GetValues(row);
                rows.Add(row.Select(value => value == DBNull.Value ? null : value).ToArray());
            }
            var types = Enumerable.Range(0, reader.FieldCount).Select(column => ColumnType(rows.Select(row => row[column]).Where(value => value != null).ToList(), reader.GetDataTypeName(column))).ToArray();
            foreach (var row in rows)
                for (var column = 0; column < row.Length; column++)
                    if (row[column] != null && row[column].GetType() != types[column]) row[column] = Convert.ChangeType(row[column], types[column], CultureInfo.InvariantCulture);
            Table(Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToArray(), types, rows);
        } while (reader.NextResult());
        Done(doneToken, 0x11, 0, Math.Max(0, reader.RecordsAffected));
    }

    static Type ColumnType(List<object> values, string declared)
    {
        if (values.Count == 0)
            return declared.Contains("INT", StringComparison.OrdinalIgnoreCase) ? typeof(int) : Regex.IsMatch(declared, "REAL|FLOA|DOUB", RegexOptions.IgnoreCase) ? typeof(double) : typeof(string);
        if (values.All(value => value is long)) return values.All(value => (long)value is >= int.MinValue and <= int.MaxValue) ? typeof(int) : typeof(long);
        if (values.All(value => value is long or double)) return typeof(double);
        return values.All(value => value is byte[]) ? typeof(byte[]) : typeof(string);
    }

    // COLMETADATA, one ROW a row, DONE with the count.
    void Table(string[] names, Type[] types, List<object[]> rows)
    {
        output.Write((byte)0x81);
        output.Write((ushort)names.Length);
        for (var column = 0; column < names.Length; column++)
        {
            output.Write(0);
            output.Write((ushort)1);
            var type = types[column];
            if (type == typeof(string)) { output.Write(new byte[] { 0xE7, 0xFF, 0xFF }); output.Write(Collation); }
            else if (type == typeof(byte[])) output.Write(new byte[] { 0xA5, 0xFF, 0xFF });
            else output.Write(type == typeof(int) ? [0x26, 4] : type == typeof(long) ? [0x26, 8] : type == typeof(double) ? [0x6D, 8] : new byte[] { 0x6F, 8 });
            Text8(names[column]);
        }
        foreach (var row in rows)
        {
            output.Write((byte)0xD1);
            for (var column = 0; column < names.Length; column++)
            {
                var value = row[column];
                if (types[column] == typeof(string) || types[column] == typeof(byte[]))
                {
                    var bytes = value as byte[] ?? (value == null ? null : Encoding.Unicode.GetBytes((string)value));
                    output.Write(bytes == null ? ulong.MaxValue : (ulong)bytes.Length);
                    if (bytes == null) continue;
                    if (bytes.Length > 0) { output.Write(bytes.Length); output.Write(bytes); }
                    output.Write(0);
                }
                else if (value == null) output.Write((byte)0);
                else if (value is int number) { output.Write((byte)4); output.Write(number); }
                else if (value is long longNumber) { output.Write((byte)8); output.Write(longNumber); }
                else if (value is double real) { output.Write((byte)8); output.Write(real); }
                else
                {
                    var date = (DateTime)value;
                    output.Write((byte)8);
                    output.Write((date.Date - new DateTime(1900, 1, 1)).Days);
                    output.Write((uint)(date.TimeOfDay.Ticks * 300 / TimeSpan.TicksPerSecond));
                }
            }
        }
        Done(doneToken, 0x11, 0xC1, rows.Count);
    }

    void Error(SqlFault fault, byte severity = 16) => Token(0xAA, () =>
    {
        output.Write(fault.Number);
        output.Write((byte)1);
        output.Write(severity);
        output.Write((ushort)fault.Message.Length);
        output.Write(Encoding.Unicode.GetBytes(fault.Message));
        Text8(Environment.MachineName + "\\" + Catalogue.Instance);
        Text8("");
        // The line number is fixed at 1, whereas SQL Server reports the line of the failing
        // statement.
        output.Write(1);
    });

    void EnvironmentChange(byte type, string newValue, string oldValue) => Token(0xE3, () => { output.Write(type); Text8(newValue); Text8(oldValue); });

    void Done(byte token, ushort status, ushort command, long count)
    {
        output.Write(token);
        output.Write(status);
        output.Write(command);
        output.Write(count);
    }

    void Text8(string text)
    {
        output.Write((byte)text.Length);
        output.Write(Encoding.Unicode.GetBytes(text));
    }

    // A token with a two-byte length before its body.
    void Token(byte type, Action body)
    {
        output.Write(type);
        var start = buffer.Position;
        output.Write((ushort)0);
        body();
        var end = buffer.Position;
        buffer.Position = start;
        output.Write((ushort)(end - start - 2));
        buffer.Position = end;
    }
}
