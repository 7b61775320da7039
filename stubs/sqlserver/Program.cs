// STAND-IN, not SQL Server: SQL Server cannot be had on this machine. This is a small TDS listener
// on 127.0.0.1 that answers the requests of the managed SqlClient (PRELOGIN without encryption,
// LOGIN7, SQL batches and RPC calls, sp_executesql among them) by handing every query to
// PostgreSQL through Npgsql and returning the rows as NVARCHAR columns. A stored procedure call
// becomes "select * from name(@p1, ...)"; parameterized text runs unchanged, since Npgsql takes
// @name placeholders. Only what hallclass needs is here; no other T-SQL.
//
// Usage: mono SqlServerStandIn.exe PORT "NPGSQL CONNECTION STRING"
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Npgsql;

class Program
{
	static void Main(string[] args)
	{
		TcpListener listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
		listener.Start();
		Console.WriteLine("SQL Server stand-in on 127.0.0.1:" + args[0] + " over PostgreSQL");
		while (true)
		{
			TcpClient client = listener.AcceptTcpClient();
			// A session that fails (the client went away, PostgreSQL is down) ends alone.
			new Thread(() =>
			{
				try
				{
					new TdsSession(client, args[1]).Run();
				}
				catch (Exception ex)
				{
					Console.WriteLine("session ended: " + ex.Message);
				}
			}) { IsBackground = true }.Start();
		}
	}
}

class TdsSession
{
	const byte PRELOGIN = 0x12, LOGIN7 = 0x10, SQLBATCH = 0x01, RPC = 0x03, REPLY = 0x04;
	const ushort SP_EXECUTESQL = 10;
	// Latin1_General_CI_AS, the collation that the client uses for its string parameters.
	static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

	readonly TcpClient client;
	readonly Stream stream;
	readonly string postgres;
	int packetSize = 4096;

	public TdsSession(TcpClient client, string postgres)
	{
		this.client = client;
		this.stream = client.GetStream();
		this.postgres = postgres;
	}

	public void Run()
	{
		using (client)
		using (NpgsqlConnection pg = new NpgsqlConnection(postgres))
		{
			byte type;
			byte[] message;
			// A message of any other type is read and dropped with no reply, whereas SQL Server
			// answers an attention sent to cancel a request with a DONE token that acknowledges
			// it.
			while ((message = ReadMessage(out type)) != null)
			{
				if (type == PRELOGIN)
				{
					Send(PreLoginReply());
				}
				else if (type == LOGIN7)
				{
					// The user name and password in LOGIN7 are never read. Any login is accepted
					// and PostgreSQL is reached with the credentials in the Npgsql connection
					// string, whereas SQL Server checks the login and refuses a bad one.
					pg.Open();
					Send(LoginReply(message));
				}
				else if (type == SQLBATCH)
				{
					string sql = Encoding.Unicode.GetString(message, HeadersLength(message), message.Length - HeadersLength(message));
					Send(Execute(pg, sql, new List<KeyValuePair<string, object>>(), false));
				}
				else if (type == RPC)
				{
					byte[] reply;
					try
					{
						reply = Rpc(pg, new Reader(message, HeadersLength(message)));
					}
					catch (NotSupportedException ex)
					{
						reply = Error(ex.Message, true);
					}
					Send(reply);
				}
			}
		}
	}

	static int HeadersLength(byte[] message)
	{
		return BitConverter.ToInt32(message, 0);
	}

	byte[] Rpc(NpgsqlConnection pg, Reader r)
	{
		ushort nameLength = r.UInt16();
		string name = nameLength == 0xFFFF ? null : r.Chars(nameLength);
		ushort procId = name == null ? r.UInt16() : (ushort)0;
		r.UInt16(); // option flags
		List<KeyValuePair<string, object>> parameters = new List<KeyValuePair<string, object>>();
		while (!r.End)
		{
			string parameterName = r.Chars(r.Byte());
			r.Byte(); // status flags
			parameters.Add(new KeyValuePair<string, object>(parameterName, r.Value()));
		}
		string sql;
		if (name == null && procId == SP_EXECUTESQL)
		{
			// statement, parameter declarations, then the values by name
			sql = (string)parameters[0].Value;
			parameters = parameters.Skip(2).ToList();
		}
		else if (name != null)
		{
			sql = "select * from " + name + "(" + string.Join(", ", parameters.Select(p => p.Key)) + ")";
		}
		else
		{
			return Error("Procedure id " + procId + " is not served by this stand-in", true);
		}
		return Execute(pg, sql, parameters, true);
	}

	byte[] Execute(NpgsqlConnection pg, string sql, List<KeyValuePair<string, object>> parameters, bool rpc)
	{
		Writer w = new Writer();
		try
		{
			using (NpgsqlCommand command = new NpgsqlCommand(sql, pg))
			{
				foreach (KeyValuePair<string, object> p in parameters)
				{
					command.Parameters.AddWithValue(p.Key.TrimStart('@'), p.Value ?? DBNull.Value);
				}
				using (NpgsqlDataReader reader = command.ExecuteReader())
				{
					long rows = 0;
					if (reader.FieldCount > 0)
					{
						w.Byte(0x81).UInt16((ushort)reader.FieldCount);
						for (int i = 0; i < reader.FieldCount; i++)
						{
							w.UInt32(0).UInt16(0x0001).Byte(0xE7).UInt16(8000).Bytes(Collation).BVarChar(reader.GetName(i));
						}
						while (reader.Read())
						{
							w.Byte(0xD1);
							for (int i = 0; i < reader.FieldCount; i++)
							{
								if (reader.IsDBNull(i))
								{
									w.UInt16(0xFFFF);
								}
								else
								{
									byte[] text = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture));
									w.UInt16((ushort)text.Length).Bytes(text);
								}
							}
							rows++;
						}
					}
					else
					{
						rows = Math.Max(reader.RecordsAffected, 0);
					}
					Done(w, rpc ? (byte)0xFF : (byte)0xFD, 0x0010, rows);
				}
			}
		}
		catch (PostgresException ex)
		{
			return Error(ex.MessageText, rpc);
		}
		if (rpc)
		{
			w.Byte(0x79).UInt32(0);
			Done(w, 0xFE, 0, 0);
		}
		return w.ToArray();
	}

	static void Done(Writer w, byte token, ushort status, long rows)
	{
		w.Byte(token).UInt16(status).UInt16(0xC1).UInt32((uint)rows).UInt32(0);
	}

	static byte[] Error(string message, bool rpc)
	{
		// Every error goes out with the same number, state, class and server name, whatever
		// PostgreSQL reported, whereas SQL Server gives each error its own number and severity.
		Writer body = new Writer().UInt32(50000).Byte(1).Byte(16).UsVarChar(message).BVarChar("stand-in").BVarChar("").UInt32(1);
		Writer w = new Writer().Byte(0xAA).UInt16((ushort)body.Length).Bytes(body.ToArray());
		Done(w, rpc ? (byte)0xFE : (byte)0xFD, 0x0002, 0);
		return w.ToArray();
	}

	static byte[] PreLoginReply()
	{
		// VERSION, ENCRYPTION = not supported, INSTOPT = matched, MARS = off
		byte[] options = { 0x00, 0, 21, 0, 6, 0x01, 0, 27, 0, 1, 0x02, 0, 28, 0, 1, 0x04, 0, 29, 0, 1, 0xFF };
		byte[] data = { 15, 0, 0x07, 0xD0, 0, 0, 0x02, 0x00, 0x00 };
		return options.Concat(data).ToArray();
	}

	byte[] LoginReply(byte[] login)
	{
		packetSize = (int)BitConverter.ToUInt32(login, 8);
		string database = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), 2 * BitConverter.ToUInt16(login, 70));
		Writer w = new Writer();
		// The database named in LOGIN7 is only echoed back in the database ENVCHANGE, and queries
		// still run in the database of the Npgsql connection string, whereas SQL Server makes the
		// named database current or fails the login.
		EnvChange(w, 1, new Writer().BVarChar(database).BVarChar(""));
		EnvChange(w, 7, new Writer().Byte(5).Bytes(Collation).Byte(0));
		EnvChange(w, 4, new Writer().BVarChar(packetSize.ToString(CultureInfo.InvariantCulture)).BVarChar(packetSize.ToString(CultureInfo.InvariantCulture)));
		Writer ack = new Writer().Byte(1).Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 }).BVarChar("SQL Server stand-in").Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
		w.Byte(0xAD).UInt16((ushort)ack.Length).Bytes(ack.ToArray());
		Done(w, 0xFD, 0, 0);
		return w.ToArray();
	}

	static void EnvChange(Writer w, byte type, Writer values)
	{
		w.Byte(0xE3).UInt16((ushort)(values.Length + 1)).Byte(type).Bytes(values.ToArray());
	}

	byte[] ReadMessage(out byte type)
	{
		MemoryStream message = new MemoryStream();
		byte[] header = new byte[8];
		type = 0;
		do
		{
			if (!ReadFully(header))
			{
				return null;
			}
			type = header[0];
			byte[] payload = new byte[((header[2] << 8) | header[3]) - 8];
			if (!ReadFully(payload))
			{
				return null;
			}
			message.Write(payload, 0, payload.Length);
		} while ((header[1] & 0x01) == 0);
		return message.ToArray();
	}

	bool ReadFully(byte[] buffer)
	{
		for (int read = 0, n; read < buffer.Length; read += n)
		{
			if ((n = stream.Read(buffer, read, buffer.Length - read)) == 0)
			{
				return false;
			}
		}
		return true;
	}

	/// <summary>Sends one reply, split into packets no larger than the negotiated size.</summary>
	void Send(byte[] reply)
	{
		int chunk = packetSize - 8;
		byte id = 1;
		for (int offset = 0; offset == 0 || offset < reply.Length; offset += chunk)
		{
			int length = Math.Min(chunk, reply.Length - offset);
			bool last = offset + length >= reply.Length;
			byte[] packet = new byte[length + 8];
			packet[0] = REPLY;
			packet[1] = (byte)(last ? 0x01 : 0x00);
			packet[2] = (byte)((length + 8) >> 8);
			packet[3] = (byte)(length + 8);
			packet[6] = id++;
			Buffer.BlockCopy(reply, offset, packet, 8, length);
			stream.Write(packet, 0, packet.Length);
		}
	}
}

/// <summary>Reads the little-endian TDS values of one request.</summary>
class Reader
{
	readonly byte[] data;
	int position;

	public Reader(byte[] data, int position)
	{
		this.data = data;
		this.position = position;
	}

	public bool End
	{
		get { return position >= data.Length; }
	}

	public byte Byte()
	{
		return data[position++];
	}

	public ushort UInt16()
	{
		position += 2;
		return BitConverter.ToUInt16(data, position - 2);
	}

	public string Chars(int count)
	{
		position += 2 * count;
		return Encoding.Unicode.GetString(data, position - 2 * count, 2 * count);
	}

	/// <summary>One parameter value: TYPE_INFO, then the value in that type.</summary>
	public object Value()
	{
		byte type = Byte();
		if (type == 0x26) // INTN
		{
			Byte();
			int length = Byte();
			position += length;
			return length == 0 ? null : length == 8 ? (object)BitConverter.ToInt64(data, position - 8) : BitConverter.ToInt32(data, position - 4);
		}
		if (type != 0xE7 && type != 0xEF && type != 0xA7 && type != 0xAF) // NVARCHAR, NCHAR, VARCHAR, CHAR
		{
			throw new NotSupportedException("Parameter type 0x" + type.ToString("X2") + " is not served by this stand-in");
		}
		Encoding encoding = type == 0xE7 || type == 0xEF ? Encoding.Unicode : Encoding.GetEncoding(1252);
		ushort maxLength = UInt16();
		position += 5; // collation
		if (maxLength != 0xFFFF)
		{
			ushort length = UInt16();
			position += length == 0xFFFF ? 0 : length;
			return length == 0xFFFF ? null : encoding.GetString(data, position - length, length);
		}
		// PLP: total length, then chunks until a zero-length one
		ulong total = BitConverter.ToUInt64(data, position);
		position += 8;
		if (total == ulong.MaxValue)
		{
			return null;
		}
		MemoryStream value = new MemoryStream();
		for (int chunk; (chunk = BitConverter.ToInt32(data, position)) != 0; position += 4 + chunk)
		{
			value.Write(data, position + 4, chunk);
		}
		position += 4;
		return encoding.GetString(value.ToArray());
	}
}

/// <summary>Builds the little-endian token stream of one reply.</summary>
class Writer
{
	readonly MemoryStream data = new MemoryStream();

	public int Length
	{
		get { return (int)data.Length; }
	}

	public Writer Byte(byte value)
	{
		data.WriteByte(value);
		return this;
	}

	public Writer Bytes(byte[] value)
	{
		data.Write(value, 0, value.Length);
		return this;
	}

	public Writer UInt16(ushort value)
	{
		return Bytes(BitConverter.GetBytes(value));
	}

	public Writer UInt32(uint value)
	{
		return Bytes(BitConverter.GetBytes(value));
	}

	public Writer BVarChar(string value)
	{
		return Byte((byte)value.Length).Bytes(Encoding.Unicode.GetBytes(value));
	}

	public Writer UsVarChar(string value)
	{
		return UInt16((ushort)value.Length).Bytes(Encoding.Unicode.GetBytes(value));
	}

	public byte[] ToArray()
	{
		return data.ToArray();
	}
}
