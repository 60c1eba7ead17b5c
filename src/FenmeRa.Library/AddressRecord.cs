using System;

/// <summary>
/// Holds one result row. Every field starts empty, so a record that was never filled returns empty
/// strings. Setters store values as given; ItemLookup.ToRecords does the trimming and the insert
/// into the address.
/// </summary>
public sealed class AddressRecord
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

	public AddressRecord()
	{
	}

	public string GetShubetsu()
	{
		return code;
	}

	public void SetShubetsu(string value)
	{
		code = value;
	}

	public string GetRenban()
	{
		return name;
	}

	public void SetRenban(string value)
	{
		name = value;
	}

	public string GetNumber()
	{
		return address;
	}

	public void SetNumber(string value)
	{
		address = value;
	}

	public string GetTodofuKanji()
	{
		return city;
	}

	public void SetTodofuKanji(string value)
	{
		city = value;
	}

	public string GetShikuchosonKanji()
	{
		return region;
	}

	public void SetShikuchosonKanji(string value)
	{
		region = value;
	}

	public string GetTyoikikaKanji()
	{
		return postalCode;
	}

	public void SetTyoikikaKanji(string value)
	{
		postalCode = value;
	}

	public string GetBiruKanji()
	{
		return phone;
	}

	public void SetBiruKanji(string value)
	{
		phone = value;
	}

	public string GetTodofuKana()
	{
		return fax;
	}

	public void SetTodofuKana(string value)
	{
		fax = value;
	}

	public string GetShikuchosonKana()
	{
		return email;
	}

	public void SetShikuchosonKana(string value)
	{
		email = value;
	}

	public string GetTyoikikaKana()
	{
		return website;
	}

	public void SetTyoikikaKana(string value)
	{
		website = value;
	}

	public string GetBiruKana()
	{
		return notes;
	}

	public void SetBiruKana(string value)
	{
		notes = value;
	}

	public string GetShinjikicho()
	{
		return status;
	}

	public void SetShinjikicho(string value)
	{
		status = value;
	}

	public string GetShinjikichoKana()
	{
		return reference;
	}

	public void SetShinjikichoKana(string value)
	{
		reference = value;
	}
}
