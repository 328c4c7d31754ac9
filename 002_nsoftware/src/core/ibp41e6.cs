/*
 * A form-data part whose value is kept as a string in formValue instead of content bytes, and
 * whose Content-Type parameters always render empty.
 */
using System;
using nsoftware.core.j2cs;


namespace nsoftware.core {
	
	
	internal class ibp41e6 : ibp41au
	{
	    public ibp41e6() : this("", "")
	    {
	    }
	    
	    public ibp41e6(System.String name, System.String value)
	    {
	        c(name);
	        a(value);
	        k("form-data");
	    }
	    
	    private System.String formValue;
	    
	    /// <summary>
	    /// Returning empty keeps boundary and name out of Content-Type.
	    /// </summary>
	    protected internal override System.String ar()
	    {
	        return "";
	    }
	    
	    public  new System.String a()
	    {
	        return formValue;
	    }
	    
	    public  new void  a(System.String value)
	    {
	        formValue = value;
	    }

        public override System.Object Clone()
        {
            return MemberwiseClone();
        }
	}
}
