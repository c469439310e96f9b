/*
 * Reads a binary channel list into a hashtable of DvbChannel objects keyed by each channel's
 * braced tuning key. Load reads a five-value header and picks one- or two-byte text from the
 * format value. It then walks records in one of two layouts, seeking by each record's stored
 * length so that fields it does not read are skipped. TotalCount keeps the header count, not the
 * number of channels kept.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;

namespace Dvb
{
	public class DvbTable
	{
		private string channelDat = null;
		public Hashtable Table = new Hashtable();
		public uint TotalCount = 0;
		public bool Valid = false;

		public bool Load( string _channelDat )
		{
			// Reloading the same path is skipped and reports success, and the earlier table stays.
			if( channelDat == _channelDat )
				return true;

			if( _channelDat == null || !System.IO.File.Exists( _channelDat ) )
				return false;

			// The path is recorded before parsing, so a later call with this path returns true
			// even if this call finds an unknown format.
			channelDat = _channelDat;

			using( var filestream = new FileStream( channelDat, FileMode.Open, FileAccess.Read, FileShare.ReadWrite ) )
			{
				Encoding dec = null;

				// Initialize Vars
				dec = null;
				dec = Encoding.Default;

				using( var reader = new BinaryReader( filestream ) )
				{
					uint versionInfo = reader.ReadUInt32();
					uint versionType = reader.ReadUInt32();
					uint headerLength = reader.ReadUInt32();
					uint structLength = reader.ReadUInt32();
					uint channelCount = reader.ReadUInt32();

				TotalCount = channelCount;
					Table = new Hashtable( (int)channelCount );
					int charSize = 1;
					byte[] data;
					string s;

					// Format 0x006F uses one-byte default-code-page text; every other value reads
					// two-byte UTF-16, so text widths double, e.g. a 32-character name takes 64
					// bytes.
					if( versionType == 0x006F )
						dec = Encoding.Default;
					else
					{
						charSize = 2;
						dec = Encoding.Unicode;
					}
					if( versionType == 0x006F || versionType == 0x0070 ) // Old File Format (Dvb)
					{
						for( int i = 0; i < channelCount; i++ )
						{
							DvbChannel dataChannel = new DvbChannel();
							long filepos = filestream.Position;
							// The leading length excludes its own four bytes, hence the + 4 when
							// seeking past the record.
							int recordSize = reader.ReadInt32();
							data = reader.ReadBytes( 32 * charSize );
							string name = dec.GetString( data ).Split( '\0' )[0];
							dataChannel.Name = name;
							data = reader.ReadBytes( 32 * charSize );
							string provider = dec.GetString( data ).Split( '\0' )[0];
							dataChannel.Provider = provider;
							ushort PMT_V_PID = reader.ReadUInt16();
							ushort PMT_A_PID = reader.ReadUInt16();
							dataChannel.PCR = reader.ReadUInt16();
							byte   video = reader.ReadByte();
							uint audio = reader.ReadUInt16();
							uint audio2 = reader.ReadUInt16();
							int TeletextPID = reader.ReadInt32();
							int ECMPID = reader.ReadInt32();
							int ECAID = reader.ReadInt32();
							dataChannel.TID = reader.ReadInt32();
							dataChannel.SID = reader.ReadInt32();
							dataChannel.Sat = reader.ReadInt32();
							int DVBCDEMOD = reader.ReadInt32();
							dataChannel.NIT = reader.ReadInt32();
							int unk5 = reader.ReadInt32();
							uint unk6 = reader.ReadByte();
							byte signalQuality = reader.ReadByte();
							dataChannel.Num = reader.ReadInt32();
							uint EMMPID = reader.ReadByte();
							int modulation = reader.ReadInt32();
							int pol = reader.ReadInt32();
							string scriptname = "";
							// Reads one character at a time until a NUL or the end of the stream
							// ends the variable-length name.
							for(;;)
							{
								data = reader.ReadBytes(1 * charSize);
								if(data.Length < charSize || dec.GetString(data) == "\0") 
								{
									break;
								}
								scriptname += dec.GetString(data);
							}
							uint unk1 = reader.ReadByte();
							uint unk = reader.ReadByte();
							uint unk2 = reader.ReadByte();
							uint unk3 = reader.ReadByte();
							uint unk4 = reader.ReadByte();
							short dummy = reader.ReadInt16();
							uint unk7 = reader.ReadByte();
							uint unk8 = reader.ReadByte();

							// A nonzero video PID marks TV; otherwise a nonzero byte at that spot
							// marks Radio, else Typ stays "other".
							if( PMT_V_PID != 0 )
								dataChannel.Typ = "TV";
							else if( unk != 0 )
								dataChannel.Typ = "Radio";

							// Records lacking a name or provider are skipped; Add throws on a
							// repeated key and the empty catch keeps the first channel.
							if( name.Length != 0 && provider.Length != 0 )
							{
								try
								{
									Table.Add( dataChannel.Get(), dataChannel );
								}catch{}
							}

							filestream.Position = filepos + recordSize + 4;;
						}
						Valid = true;
						return true;
					}
					else if( versionType == 0x0071 || versionType == 0x0072 ) //New File Format
					{
						for( int i = 0; i < channelCount; i++ )
						{
							DvbChannel chn = new DvbChannel();
							// This format stores no channel number: channels are numbered in file
							// order, from 1.
							chn.Num = i + 1;
							long posi = filestream.Position;
							// This layout's record length is a 16-bit count measured from the
							// record's start, including itself.
							short structSize = reader.ReadInt16();
							chn.TID = reader.ReadInt16();
							chn.SID = reader.ReadInt16();
							chn.Sat = reader.ReadInt16();
							ushort pid = reader.ReadUInt16();
							chn.NIT = reader.ReadInt16();
							ushort ecmType = reader.ReadUInt16();
							uint hValue = reader.ReadUInt32();

							s = dec.GetString( reader.ReadBytes( 64 * charSize ) ).Split( '\0' )[0];
							chn.Name = s;

							// The first 32-character field is read and then overwritten; the
							// second becomes the provider.
							s = dec.GetString( reader.ReadBytes( 32 * charSize ) ).Split( '\0' )[0];
							s = dec.GetString( reader.ReadBytes( 32 * charSize ) ).Split( '\0' )[0];
							chn.Provider = s;

							s = dec.GetString( reader.ReadBytes( 32 * charSize ) ).Split( '\0' )[0];
							ushort v_pid = reader.ReadUInt16();
							ushort a_pid = reader.ReadUInt16();
							ushort v_type = reader.ReadUInt16();
							ushort a_type = reader.ReadUInt16();
							ushort unkPid = reader.ReadUInt16();
							uint ecmPid = reader.ReadByte();					
							filestream.Position += 480;
							byte audioChan = reader.ReadByte();

							//seek to end of record
							filestream.Position = posi + structSize;

							if(v_pid != 0)
								chn.Typ = "TV";
							else
							{
								// With no video PID and zero audio channels the record is dropped;
								// the seek above has already moved past it.
								if(audioChan == 0) continue;
								chn.Typ = "Radio";
							}

							// Only an empty name excludes a record here; the provider may be
							// empty.
							if( chn.Name.Length != 0 )
							{
								try
								{
									Table.Add( chn.Get(), chn );
								}catch{}
							}
						}
						Valid = true;
						return true;
					}
				}
			}

			// Unknown format values end here with false, and Valid is left unchanged.
			return false;
		}
	}//DvbTable
}
