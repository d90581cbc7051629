/*
 * Abstract base for tags, holding the uid, tag type and the Reader used for tag-level commands.
 * Subclasses such as Iso15693Tag reach the reader through _reader, and ToString shows the uid.
 */
namespace Quabera
{
    public abstract class Tag
    {
        protected Uid _uid;
        protected TagType _tagtype;
        protected Reader _reader;
        public Tag(Uid uid, TagType tagtype, Reader reader)
        {
            _uid = uid;
            _tagtype = tagtype;
            _reader = reader;
        }
        public Uid Uid { get { return _uid; } }
        public TagType TagType { get { return _tagtype; } }
        public Reader Reader { get { return _reader; } }
        public override string ToString()
        {
            return _uid.ToString();
        }
    }
}
