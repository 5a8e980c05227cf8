namespace QuataRo.FlowCollector.Protocols
{
    using System;
    using System.Collections;

    public class IpfixTemplate
    {
        Structures.IpfixTemplateHeader _hdr;
        ArrayList _fields;
        ushort _pduSize;

        /// <summary>
        /// Represents an IPFIX/Netflow v9 template.
        /// </summary>
        /// <param name="TemplateId">The Id to be assigned.</param>
        public IpfixTemplate(UInt16 TemplateId)
        {
            _hdr.templateId = TemplateId; //user defined templates > 255
            _fields = new ArrayList();
        }


        /// <summary>
        /// Adds a field to the template flows definition.
        /// </summary>
        /// <param name="type">The value of the field according to IPFIX definition.</param>
        /// <param name="length">The length of the field (in bytes).</param>
        public void AddField(TemplateType type, ushort length)
        {
            Structures.IpfixTemplateField field;

            field = new Structures.IpfixTemplateField();
            field.elementId = type;
            field.Length = length;

            _fields.Add(field);
            _pduSize += length;
            _hdr.fieldCount++;
        }

        /// <summary>
        /// Gets the list of field added to this template and defining its flows.
        /// </summary>
        /// <returns>A reference to the list containing the fields defined for this template.</returns>
        public ArrayList GetFields()
        {
            return _fields;
        }

        /// <summary>
        /// Gets the template Id to be assigned.
        /// </summary>
        public ushort TemplateId
        {
            get { return _hdr.templateId; }
        }
        /// <summary>
        /// Gets FieldCount which represents the number of fields added to this template and defining its flows.
        /// </summary>
        public ushort FieldCount
        {
            get { return _hdr.fieldCount; }
        }

        /// <summary>
        /// Gets the length of this template flowset.
        /// </summary>
        public ushort FlowsetLength
        {
            get
            {
                Structures.IpfixTemplateField @field;
                ushort length = 8;

                foreach (var obj in _fields)
                {
                    @field = (Structures.IpfixTemplateField)obj;
                    if (@field.IsEnterpriseField)
                    {
                        length += 8;
                    }
                    else length += 4;
                }

                return length;
            }
        }

        /// <summary>
        /// Gets the pdu size which represents the size of the flow according to this template definition. 
        /// The flow length of the flow set record will be the multiple of _pduSize.
        /// </summary>
        public ushort PduSize
        {
            get { return _pduSize; }
        }
    }//IpfixTemplate
}
