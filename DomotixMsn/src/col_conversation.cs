/*
 * Keeps one running text transcript per contact mail for MSN conversations. `col_conversation`
 * stores `Conversation` objects and, in `add`, subscribes to each one's switchboard events.
 * Incoming messages and contact joins are appended to the `h_texte` table, keyed by mail. `say`
 * sends text and records it, creating and inviting a new conversation through `obj_msn` when none
 * holds the contact. Each change raises `evt_new_message` with the contact's whole transcript so
 * far. `cls_conversation` wraps a single conversation and caches its switchboard.
 */
using System;
using System.Collections;

using Microsoft.VisualBasic;
using System.Runtime.CompilerServices;
namespace DomotixMsn
{
	public class cls_conversation
	{


		private XihSolutions.DotMSN.Conversation _conv;
		public XihSolutions.DotMSN.Conversation conv {
			get { return _conv; }
			// Setting `conv` also copies its `Switchboard`, so a null value throws here.
			set {
				_conv = value;
				_switchboard = _conv.Switchboard;
			}
		}
		[AccessedThroughProperty("_switchboard")]
		private XihSolutions.DotMSN.SBMessageHandler __switchboard;

		private XihSolutions.DotMSN.SBMessageHandler _switchboard {
			get { return __switchboard; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			set { __switchboard = value; }
		}
		public string text;
		public bool contains_unread_text;
		public cls_conversation()
		{
			contains_unread_text = false;
		}
	}
	/// <summary>
	/// contient la liste des conversations
	/// </summary>
	public class col_conversation : CollectionBase, IDisposable
	{
		public delegate void evt_new_messageEventHandler(string e_contact_mail, string e_text);
		private Hashtable h_texte;
		public XihSolutions.DotMSN.Messenger obj_msn;

		private evt_new_messageEventHandler evt_new_messageEvent;
		public event evt_new_messageEventHandler evt_new_message {
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { evt_new_messageEvent += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { evt_new_messageEvent -= value; }
		}
		[IndexerName("item")]
		public XihSolutions.DotMSN.Conversation this[int e_index] {
			get { return (XihSolutions.DotMSN.Conversation)InnerList[e_index]; }
			set { InnerList[e_index] = value; }
		}
		public void Dispose()
		{
			// Walks from the last slot down, disposing any item that is `IDisposable`; each slot
			// is set to null rather than removed, so `Count` stays the same.
			for (int i = InnerList.Count - 1; i >= 0; i += -1) {
				IDisposable item = InnerList[i] as IDisposable;
				if (item != null) {
					item.Dispose();
				}
				InnerList[i] = null;
			}
		}
		/// <summary>
		/// The four handlers attached here are what feed `h_texte` and raise `evt_new_message` for
		/// this conversation.
		/// </summary>
		public void add(XihSolutions.DotMSN.Conversation e_value)
		{
			InnerList.Add(e_value);
			e_value.Switchboard.ContactJoined += _switchboard_ContactJoined;
			e_value.Switchboard.SessionClosed += _switchboard_SessionClosed;
			e_value.Switchboard.SessionEstablished += _switchboard_SessionEstablished;
			e_value.Switchboard.TextMessageReceived += _switchboard_TextMessageReceived;
		}
		/// <summary>
		/// Returns the first stored conversation whose switchboard contact list has `e_mail` as a
		/// key, or null if none does.
		/// </summary>
		public XihSolutions.DotMSN.Conversation get_item_by_mail(string e_mail)
		{
			XihSolutions.DotMSN.Conversation functionReturnValue = null;
			foreach (XihSolutions.DotMSN.Conversation i in InnerList) {
				if (i.Switchboard.Contacts.ContainsKey(e_mail)) {
					functionReturnValue = i;
					break;
				}
			}
			return functionReturnValue;
		}

		private void _switchboard_TextMessageReceived(object sender, XihSolutions.DotMSN.TextMessageEventArgs e)
		{
			// A sender's first message starts their transcript with the translated
			// "conversation_started" line.
			if (!h_texte.ContainsKey(e.Sender.Mail)) {
				h_texte.Add(e.Sender.Mail, DomotixTools.cls_translation.get_translation("msn", "conversation_started") + "\r\n");
			}
			// Example: transcript "A\r\n", and Bob sends "hi", gives "A\r\nBob : hi\r\n"; the
			// event then carries this full text, not just the new line.
			h_texte[e.Sender.Mail] = h_texte[e.Sender.Mail] + e.Sender.Name + " : " + e.Message.Text + "\r\n";
			if (evt_new_messageEvent != null) {
				evt_new_messageEvent(e.Sender.Mail, h_texte[e.Sender.Mail].ToString());
			}
		}
		private void _switchboard_ContactJoined(object sender, XihSolutions.DotMSN.ContactEventArgs e)
		{
			// A contact who joins with no transcript yet starts from an empty one, with no header
			// line.
			if (!h_texte.ContainsKey(e.Contact.Mail)) {
				h_texte.Add(e.Contact.Mail, "");
			}
			h_texte[e.Contact.Mail] = h_texte[e.Contact.Mail] + DomotixTools.cls_translation.get_translation("msn", "contact_0_is_connected", e.Contact.Name) + "\r\n";
			if (evt_new_messageEvent != null) {
				evt_new_messageEvent(e.Contact.Mail, h_texte[e.Contact.Mail].ToString());
			}
		}
		private void _switchboard_SessionClosed(object sender, EventArgs e)
		{
		}
		private void _switchboard_SessionEstablished(object sender, EventArgs e)
		{
		}
		/// <summary>
		/// Unknown mails give "" instead of throwing.
		/// </summary>
		public string get_conversation_text(string e_mail)
		{
			if (h_texte.ContainsKey(e_mail)) {
				return h_texte[e_mail].ToString();
			} else {
				return "";
			}
		}
		/// <summary>
		/// Returns true only when `SendTextMessage` completes without throwing.
		/// </summary>
		public bool say(string e_contact_mail, string e_text)
		{
			XihSolutions.DotMSN.Conversation oConv = get_item_by_mail(e_contact_mail);
			if (Information.IsNothing(oConv)) {
				oConv = obj_msn.CreateConversation();
				oConv.Invite(e_contact_mail);
				// Pauses 500 ms after the invite before the new conversation's switchboard is
				// checked.
				System.Threading.Thread.Sleep(500);
			}
			if (!h_texte.ContainsKey(e_contact_mail)) {
				h_texte.Add(e_contact_mail, DomotixTools.cls_translation.get_translation("msn", "connecting") + "\r\n");
			}
			bool bFound = false;
			XihSolutions.DotMSN.TextMessage oTextMessage = null;
			if (!Information.IsNothing(oConv.Switchboard)) {
				try {
					oTextMessage = new XihSolutions.DotMSN.TextMessage();
					oTextMessage.Text = e_text;
					oConv.Switchboard.SendTextMessage(oTextMessage);
					bFound = true;
				} catch (Exception ex) {
					// On a send failure the translated "connecting" line is appended again, and
					// the unsent text is not recorded.
					h_texte[e_contact_mail] = h_texte[e_contact_mail].ToString() + DomotixTools.cls_translation.get_translation("msn", "connecting") + "\r\n";
					bFound = false;
				}
			} else {
				bFound = false;
			}
			if (bFound) {
				h_texte[e_contact_mail] = h_texte[e_contact_mail].ToString() + DomotixTools.cls_translation.get_translation("msn", "me") + " : " + e_text + "\r\n";
			}
			// Raised whether or not the send succeeded, so listeners also see the "connecting"
			// lines.
			if (evt_new_messageEvent != null) {
				evt_new_messageEvent(e_contact_mail, h_texte[e_contact_mail].ToString());
			}
			return bFound;
		}
		public col_conversation()
		{
			h_texte = new Hashtable();
		}
	}
}
