{
 "substituto": "Substituto do servidor do jogo: lista de atualizações de exemplo.",
 "Versoes": [
  {
   "versao": "2",
   "patch": "Correções do mapa",
   "arquivo": "patch2.zip"
  },
  {
   "versao": "3",
   "patch": "Novo mapa",
   "arquivo": "patch3.zip"
  }
 ]
}
