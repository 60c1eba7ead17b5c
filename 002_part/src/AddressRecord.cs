using System;

/// <summary>
/// Holds one result row. Every field starts empty, so a record that was never filled returns empty
/// strings. Setters store values as given; ItemLookup.ToRecords does the trimming and the insert
/// into the address.
/// </summary>
public sealed class LookupRecord
{
	private string code = String.Empty;
	private string name = String.Empty;
	private string address = String.Empty;
	private string city = String.Empty;
	private string region = String.Empty;
	private string postalCode = String.Empty;
	private string phone = String.Empty;
	private string fax = String.Empty;
	private string email = String.Empty;
	private string website = String.Empty;
	private string notes = String.Empty;
	private string status = String.Empty;
	private string reference = String.Empty;

	public LookupRecord()
	{
	}

	public string GetCode()
	{
		return code;
	}

	public void SetCode(string value)
	{
		code = value;
	}

	public string GetName()
	{
		return name;
	}

	public void SetName(string value)
	{
		name = value;
	}

	public string GetAddress()
	{
		return address;
	}

	public void SetAddress(string value)
	{
		address = value;
	}

	public string GetCity()
	{
		return city;
	}

	public void SetCity(string value)
	{
		city = value;
	}

	public string GetRegion()
	{
		return region;
	}

	public void SetRegion(string value)
	{
		region = value;
	}

	public string GetPostalCode()
	{
		return postalCode;
	}

	public void SetPostalCode(string value)
	{
		postalCode = value;
	}

	public string GetPhone()
	{
		return phone;
	}

	public void SetPhone(string value)
	{
		phone = value;
	}

	public string GetFax()
	{
		return fax;
	}

	public void SetFax(string value)
	{
		fax = value;
	}

	public string GetEmail()
	{
		return email;
	}

	public void SetEmail(string value)
	{
		email = value;
	}

	public string GetWebsite()
	{
		return website;
	}

	public void SetWebsite(string value)
	{
		website = value;
	}

	public string GetNotes()
	{
		return notes;
	}

	public void SetNotes(string value)
	{
		notes = value;
	}

	public string GetStatus()
	{
		return status;
	}

	public void SetStatus(string value)
	{
		status = value;
	}

	public string GetReference()
	{
		return reference;
	}

	public void SetReference(string value)
	{
		reference = value;
	}
}
