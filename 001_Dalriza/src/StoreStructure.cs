using System;
using System.Collections;
using Dalriza.Model.Persistence;

/// <summary>
/// The structure of the descriptor
/// </summary>
public class StoreStructure
{
	private StructureDescriptorId id;
	private StructureId storeId;
	private StoreStructureLayout layout;
	private ArrayList fields = new ArrayList();

	/// <summary>
	/// Constructs an empty object
	/// </summary>
	public StoreStructure()
	{
	}

	/// <summary>
	/// Constructs an object of known type, and knows its identifier in the serialized file.
	/// </summary>
	/// <param name="id"></param>
	/// <param name="dsid"></param>
	public StoreStructure(StructureDescriptorId id, StructureId dsid)
	{
		this.id = id;
		storeId = dsid;
	}

	/// <summary>
	/// Takes the descriptor identifier and layout from the attribute of the given object and, for a fixed layout, builds its field list.
	/// </summary>
	/// <param name="substance"></param>
	/// <param name="plateform"></param>
	public virtual void Initialize(object substance,IStoreObjectStream plateform)
	{
		if(null == substance)
		{
			plateform.GenerateException
				(new StoreFormatException(StringTable.GetString("&ܶעډڃ׏ؔطֵ۵ݳ6&آ֫ٗدֵ1$ؔ܃۝2^ؔܳۗؔנڜء $ۗ؟ې ؿؔܽ׍؈ר$ؔ1$֗י֌ڔ!$֋ې۳ۗؔ؟ۍؔכٟ۰!^^ؽأ؃ۈۭۗכ!$؏ײܶ١ܵא $רליכؽ۝ۑؔ؟ۍؔיܳ٭ۇ!$مِٕرٖٓ٫ګ%$̭•̂̿͂6$Ȗ̿•ʲȓǵƍ̔!$μ̳ݗ:$ۍ̶ؖ##̔!$߈44̴44̼̔!$ߜ)6ۨ$^ۍӳ躴")),
				true);
			return;
		}

		PersistentTypeAttribute dqa = ObjectStoreHelper.FindStructureAttribute(substance);

		if(null == dqa)
		{
			plateform.GenerateException
				(new StoreFormatException(string.Format(StringTable.GetString("ۇؔأِ֗؍؟ؿ\"$נۺ٧ִ)%ی \"%ܳ۝ٓؓ׍أ%ݍؿܿرٙרכ!$ԃה\"%أ٭י׍ר;ܭ۞غި־dz۝ܷג$\"%؉קͭʕij̶̭ģǾ!$ʵ 㳭̏δʗ̏ʭˑٶ\""), substance.GetType().Name)),
				false);
			return;
		}
		//Get the descriptor ID
		Id = dqa.DescriptorId;

		//Get the structure layout
		Layout = dqa.Layout;

		if(StoreStructureLayout.Fixed==Layout)
			//Build the metadata for the descriptor
			fields = ObjectStoreHelper.GetSortedFieldNames(substance);
	}

	/// <summary>
	/// Save the descriptor structure into the store
	/// </summary>
	/// <param name="oOutput"></param>
	/// <param name="blocks"></param>
	public virtual void Save(IStoreObjectStream oOutput,ObjectRecord blocks)
	{
		// Descriptor ID, StoreStructure ID, Layout
		oOutput.WriteStoreStructureId(Id);
		oOutput.WriteStoreStructureDescriptorId(StoreId);
		oOutput.Write((byte)Layout);

		if(StoreStructureLayout.Fixed==Layout)
		{//Note that we only write the metadata when structure layout is fixed
			oOutput.WriteCount(fields.Count);

			//Write each field
			foreach(StoreField oFieldInfo in fields)
			{
				oFieldInfo.Save(oOutput);
			}
		}
	}

	/// <summary>
	/// Load the descriptor structure from the plateform
	/// </summary>
	/// <param name="iInput"></param>
	public virtual void Load(IStoreObjectStream iInput)
	{
		//Get the descriptor ID
		Id = iInput.ReadStoreStructureId();
		//Get the StoreStructure ID
		StoreId = iInput.ReadStoreStructureDescriptorId();
		//Get the Layout
		Layout = (StoreStructureLayout)iInput.Byte();

		if( Layout != StoreStructureLayout.VariableNonDescribed && Layout != StoreStructureLayout.Variable && Layout != StoreStructureLayout.Fixed )
		{
			iInput.GenerateException
				(new StoreFormatException(string.Format(StringTable.GetString("ۇؔضۙؔٵۗؔ؟ء\"$=ͭ\"%ۋ֫וء$ק٭ا\"%̭ͯ̒Νʕ̶͍ʯؗؔ أؔ =m =$̶ͭ\"%۸ܷ֎֌ٶ$ݳ٭ܜ\""), (byte)Layout)),
				false);
		}
		else if( Layout == StoreStructureLayout.Fixed )
		{

			//Read the number of metadata fields
			int nCnt = iInput.ReadCount();

			//Read each field
			for( int n = 0; n < nCnt; n++ )
			{
				StoreField ofi = new StoreField();
				ofi.Load( iInput );
				fields.Add( ofi );
			}				
		}
	}

	/// <summary>
	/// Read a StoreStructure Num Fields header
	/// </summary>
	/// <param name="iInput"></param>
	/// <returns></returns>
	public virtual int ReadNumFields(IStoreObjectStream iInput)
	{
		if( Layout == StoreStructureLayout.Fixed )
		{//no information in the storage
			return fields.Count;
		}
		else if( Layout == StoreStructureLayout.Variable )
		{
			return iInput.ReadCount();
		}

		iInput.GenerateException( new StoreFormatException( StringTable.GetString("ݳلَݳ٭ۙؑؔҷӹ۰ۇ٭؞ئɲ%ܝߒ ع٭ۙ׏ִۗؔ ݻ۳׍ێҷӹݝ۝ߒҷӹ۰ۇݽ ۇ׍؍Λȿȱɩ־αǯ͗շԯ·̫!$ِߒҷӹ۰ۇ١ ߒҷӹ۰ۇם") ), true );
		return 0;
	}

	/// <summary>
	/// Write out the StoreStructureLayout NumFields header.
	/// </summary>
	/// <param name="iCount">Current number of fields in the store structure</param>
	/// <param name="iOutput"></param>
	public virtual void WriteNumFields(int iCount,IStoreObjectStream iOutput)
	{
		if( Layout == StoreStructureLayout.Fixed )
		{//no information written to store medium
			if( iCount != fields.Count )
			{
				iOutput.GenerateException( new StoreFormatException( string.Format(StringTable.GetString("ݻ۳לۣ٭ۙؑ!$ݓ٭ޝʒ%:&գז־ ״\"% \"%;&חא־ ״\"% \"%Ԕٲʆ\"%ؓٯלˏ̕ԭܽߵǯ۔٭۔؞ׯܖ\"$%־מֶߒҷӹݓ۸ں!$۷٭۰ہ׽ݚڶؔۡ\"$%־מֶߒҷӹݓ۸ں!$۷٭۰ہ׽ݚڶؔۡۆ\""), fields.Count, iCount) ), false );
			}
		}
		else if( Layout == StoreStructureLayout.Variable )
		{
			iOutput.WriteCount( iCount );
		}
		else
		{//Not describeable without schema layouts
			iOutput.GenerateException( new StoreFormatException( StringTable.GetString("؝̵ܸдϘ̼ũӭҤƷӪݬ֘!$ٟ۰լ֔ݓ۝ ݾڶ־ػݳٵ􂝸ӿܘٽݽ٭יؓ ۍӸҸܶ־ػݳٵ$")), false );
		}
	}

	/// <summary>
	/// Get the nth called field.
	/// </summary>
	/// <param name="i"></param>
	/// <param name="iPlateform"></param>
	/// <returns></returns>
	public virtual StoreField GetNextField(int i,IStoreObjectStream iPlateform)
	{
		if( Layout == StoreStructureLayout.Fixed )
		{//no information in the storage
			byte type = iPlateform.Byte();
			return (StoreField) fields[i];
		}
		else if( Layout == StoreStructureLayout.Variable )
		{
			StoreField field = new StoreField();
			field.Load(iPlateform);
			byte cTypeDescriptor = iPlateform.Byte();
			return field;
		}

		iPlateform.GenerateException( new StoreFormatException( StringTable.GetString("ݳلَݳ٭ۙؑؔҷӹ۰ۇ٭؞ئɲ%ܝߒ ع٭ۙ׏ִۗؔ ݻ۳׍ێҷӹݝ۝ߒҷӹ۰ۇݽ ۇ׍؍Λȿȱɩ־αǯ͗շԯ·̫!$ِߒҷӹ۰ۇ١ ߒҷӹ۰ۇם") ), true );
		return null;
	}

	/// <summary>
	/// Gets the set of fields in the underlying type that represents this file descriptor so that the descriptor can be reconstituted if necessary.
	/// </summary>
	public virtual ArrayList Fields
	{
		get
		{
			return ArrayList.ReadOnly(fields);
		}
	}
	/// <summary>
	/// Gets and sets the unique surrogate-type's unique identifier.
	/// </summary>
	public StructureDescriptorId Id
	{
		get
		{
			return id;
		}
		set
		{
			id = value;
		}
	}

	/// <summary>
	/// Gets and sets the unique serialised file identifier for the given descriptor
	/// </summary>
	public StructureId StoreId
	{
		get
		{
			return storeId;
		}
		set
		{
			storeId = value;
		}
	}

	/// <summary>
	/// Gets and sets the structure layout for the given StructureLayoutDescriptor.
	/// </summary>
	public StoreStructureLayout Layout
	{
		get
		{
			return layout;
		}
		set
		{
			layout = value;
		}
	}
}
