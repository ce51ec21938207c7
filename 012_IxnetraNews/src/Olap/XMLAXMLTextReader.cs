/*
 * Wraps XmlTextReader over a stream owned by an XmlaClient and changes only error handling and
 * closing. Each overridden member calls the base implementation. While the reader is marked
 * detached, any exception goes through HandleException. An IOException closes the reader, drops
 * the client and comes out as an ApplicationException, "Connection Broken"; any other failure
 * hands the reader back to the client through ReturnReader and is rethrown unchanged. DetachReader
 * sets the flag, and Close or a handled error clears it again.
 */
using System;
using System.IO;
using System.Xml;

namespace Ixnetra.News.Olap
{
	internal class XmlaXmlTextReader : XmlTextReader
	{
		#region Properties

		/// <summary>
		/// Every property, indexer and method below follows this pattern: call the base member, and
		/// on failure, if detached, let HandleException decide. A non-null result replaces the
		/// original exception; otherwise the original is rethrown.
		/// </summary>
		public override XmlNodeType NodeType{
			get{
				try{
					return base.NodeType;
				}catch(Exception ex){
					// When the flag is clear, no cleanup runs and the exception passes through
					// untouched.
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						// Only the IOException path returns a replacement, and it carries the
						// original as its inner exception.
						if(throwex != null) throw throwex;
					}
					// A bare throw keeps the original stack trace, where throw ex would reset it.
					throw;
				}
			}
		}
		public override string Name{
			get{
				try{
					return base.Name;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string LocalName{
			get{
				try{
					return base.LocalName;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string NamespaceURI{
			get{
				try{
					return base.NamespaceURI;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string Prefix{
			get{
				try{
					return base.Prefix;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override bool HasValue{
			get{
				try{
					return base.HasValue;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string Value{
			get{
				try{
					return base.Value;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		/// <summary>
		/// Even plain state getters are wrapped, so a failure in any of them cleans up the same way
		/// as a failure in Read.
		/// </summary>
		public override int Depth{
			get{
				try{
					return base.Depth;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string BaseURI{
			get{
				try{
					return base.BaseURI;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override bool IsEmptyElement{
			get{
				try{
					return base.IsEmptyElement;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override bool IsDefault{
			get{
				try{
					return base.IsDefault;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override char QuoteChar{
			get{
				try{
					return base.QuoteChar;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override XmlSpace XmlSpace{
			get{
				try{
					return base.XmlSpace;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string XmlLang{
			get{
				try{
					return base.XmlLang;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override int AttributeCount{
			get{
				try{
					return base.AttributeCount;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override bool CanResolveEntity{
			get{
				try{
					return base.CanResolveEntity;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override bool EOF{
			get{
				try{
					return base.EOF;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override ReadState ReadState{
			get{
				try{
					return base.ReadState;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override bool HasAttributes{
			get{
				try{
					return base.HasAttributes;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override XmlNameTable NameTable{
			get{
				try{
					return base.NameTable;
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		/// <summary>
		/// The attribute indexers use the same wrapping, so a failed attribute lookup also triggers
		/// the cleanup.
		/// </summary>
		public override string this[int i]{
			get{
				try{
					return base[i];
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string this[string name]{
			get{
				try{
					return base[name];
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		public override string this[string name, string namespaceURI]{
			get{
				try{
					return base[name, namespaceURI];
				}catch(Exception ex){
					if(IsReaderDetached){
						Exception throwex = HandleException(ex);
						if(throwex != null) throw throwex;
					}
					throw;
				}
			}
		}
		/// <summary>
		/// HandleException is consulted only while this is true.
		/// </summary>
		internal bool IsReaderDetached{
			get{
				return detached;
			}
		}

		#endregion

		#region Methods

		public override string GetAttribute(string name){
			try{
				return base.GetAttribute(name);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string GetAttribute(string name, string namespaceURI){
			try{
				return base.GetAttribute(name, namespaceURI);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string GetAttribute(int i){
			try{
				return base.GetAttribute(i);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool MoveToAttribute(string name){
			try{
				return base.MoveToAttribute(name);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool MoveToAttribute(string name, string ns){
			try{
				return base.MoveToAttribute(name, ns);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override void MoveToAttribute(int i){
			try{
				base.MoveToAttribute(i);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool MoveToFirstAttribute(){
			try{
				return base.MoveToFirstAttribute();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool MoveToNextAttribute(){
			try{
				return base.MoveToNextAttribute();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool MoveToElement(){
			try{
				return base.MoveToElement();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		/// <summary>
		/// Read pulls data from the stream, so an IOException from a dropped connection can surface
		/// here and be turned into the Connection Broken exception.
		/// </summary>
		public override bool Read(){
			try{
				return base.Read();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		/// <summary>
		/// A detached reader must first be handed back to its client before the base reader is
		/// closed. A reader that is not detached is simply closed.
		/// </summary>
		public override void Close(){
			if(IsReaderDetached){
				try{
					try{
						// Passing true lets ReturnReader call EndReceival on the client when the
						// document was not read to its end.
						ReturnReader(true);
					}catch(Exception ex){
						// ReturnReader clears the flag before calling EndReceival, so an exception
						// from EndReceival reaches here with the flag already false and is
						// rethrown as is.
						if(IsReaderDetached){
							Exception throwex = HandleException(ex);
							if(throwex != null) throw throwex;
						}
						throw;
					}
				}finally{
					// The finally block closes the base reader even if handing back fails.
					base.Close();
				}
			}else{
				// Without the flag the client is left alone and only the XML reader is closed.
				base.Close();
			}
		}
		/// <summary>
		/// Skip can consume many nodes from the stream, so it gets the same IOException conversion
		/// as Read.
		/// </summary>
		public override void Skip(){
			try{
				base.Skip();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string ReadString() {
			try{
				return base.ReadString();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override XmlNodeType MoveToContent(){
			try{
				return base.MoveToContent();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override void ReadStartElement(){
			try{
				base.ReadStartElement();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override void ReadStartElement(string name){
			try{
				base.ReadStartElement(name);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override void ReadStartElement(string localname, string ns){
			try{
				base.ReadStartElement(localname, ns);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string ReadElementString() {
			try{
				return base.ReadElementString();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string ReadElementString(string name) {
			try{
				return base.ReadElementString(name);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string ReadElementString(string localname, string ns) {
			try{
				return base.ReadElementString(localname, ns);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override void ReadEndElement(){
			try{
				base.ReadEndElement();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool IsStartElement(){
			try{
				return base.IsStartElement();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool IsStartElement(string name) {
			try{
				return base.IsStartElement(name);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override bool IsStartElement(string localname, string ns){
			try{
				return base.IsStartElement(localname, ns);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		/// <summary>
		/// ReadInnerXml and ReadOuterXml read whole subtrees and are wrapped like the other reads.
		/// </summary>
		public override string ReadInnerXml() {
			try{
				return base.ReadInnerXml();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string ReadOuterXml() {
			try{
				return base.ReadOuterXml();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override string LookupNamespace(string prefix){
			try{
				return base.LookupNamespace(prefix);
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		public override void ResolveEntity(){
			try{
				base.ResolveEntity();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}
		/// <summary>
		/// This is the last wrapped member; any new override should copy the same try/catch shape
		/// to keep error handling consistent.
		/// </summary>
		public override bool ReadAttributeValue(){
			try{
				return base.ReadAttributeValue();
			}catch(Exception ex){
				if(IsReaderDetached){
					Exception throwex = HandleException(ex);
					if(throwex != null) throw throwex;
				}
				throw;
			}
		}

		#endregion

		#region Non public methods

		/// <summary>
		/// Only sets the flag; a second call has no further effect. From here on, failures and
		/// Close involve the client.
		/// </summary>
		internal void DetachReader(){
			if(!IsReaderDetached) detached = true;
		}
		/// <summary>
		/// Clears the flag first, so a failure while handing back is not routed into
		/// HandleException again.
		/// </summary>
		private void ReturnReader(bool callEndReceival){
			if(IsReaderDetached){
				detached = false;
				// At end of file, EndReceival is not called and the client reference is kept.
				if(base.ReadState != ReadState.EndOfFile){
					// HandleException's IOException path passes false, so EndReceival is skipped
					// on a broken stream.
					if(callEndReceival && client != null){
						client.EndReceival(false);
						// Dropping the reference makes later hand-back calls skip the client.
						client = null;
					}
				}
			}
		}
		/// <summary>
		/// Returns the exception the caller should throw instead, or null to rethrow the original.
		/// It never throws itself, because every cleanup step is guarded.
		/// </summary>
		private Exception HandleException(Exception ex){
			// An IOException means the stream is unusable, so the reader is closed and the client
			// detached, not handed back.
			if(ex is IOException){
				try{
					// Cleanup errors are swallowed so they cannot hide the original failure.
					try{if(client != null){
							this.ReturnReader(false);
							base.Close();
							client = null;
						}
					}catch(Exception){}
				}finally{
					// Runs regardless of the inner block, closing the base reader again and
					// clearing the client even when it was already null.
					base.Close();
					client = null;
				}
				// The exception is returned, not thrown, so the caller throws it from its own
				// catch block.
				return new ApplicationException("Connection Broken", ex);
			}else{
				// For other exceptions the reader is handed back with EndReceival, any error from
				// that is ignored, and the caller rethrows the original.
				try{
					this.ReturnReader(true);
				}catch(Exception){}
			}
			return null;
		}

		#endregion

		#region Constructors

		/// <summary>
		/// The reader starts not detached, so until DetachReader is called, exceptions pass
		/// straight through.
		/// </summary>
		internal XmlaXmlTextReader(XmlaClient client, Stream stream) : base(stream){
			// A null client is rejected at once, since the hand-back paths rely on it being set at
			// first.
			if(client == null) throw new ArgumentNullException("client");
			this.client = client;
			// A null resolver means no external DTDs or entities are fetched while parsing the
			// response.
			this.XmlResolver = null;
		}

		#endregion

		#region Private fields

		/// <summary>
		/// Set by the constructor. It is cleared after EndReceival or when an IOException closes
		/// the reader.
		/// </summary>
		private XmlaClient client;
		/// <summary>
		/// False until DetachReader sets it; ReturnReader clears it.
		/// </summary>
		private bool detached = false;

		#endregion
	}
}
